''' <summary>
''' Holds one drop-down entry, with Text as the label shown and Value as the integer kept, as built
''' by the year, month and day lists.
''' </summary>
Public Class DropDownListDate_Data
    Protected _Text As String
    Protected _Value As Integer

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(value As String)
            _Text = value
        End Set
    End Property
    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(value As Integer)
            _Value = value
        End Set
    End Property
End Class
