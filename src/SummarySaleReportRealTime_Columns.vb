' Holds one report row with every field as a String, using the same names as
' SummarySaleReportRealTime_Data. Each property reads or writes its own protected field with no
' conversion, validation or trimming, so whatever text a caller stores is returned unchanged and
' unset fields read as Nothing. Instances are kept in SummarySaleRealTime_Data.SummarySaleColumn.
Imports POSMySql.POSMySqlImportBase
Imports POSMySql.Type.POSTypeImportBase

''' <summary>
''' Needed so that a SummarySaleRealTime_Data holding a list of these rows can pass through binary
''' serialization, which requires every type in the object graph to carry the attribute.
''' </summary>
<Serializable()> _
Public Class SummarySaleReportRealTime_Columns
        ''' <summary>
        ''' Kept as text, unlike the Integer ProductLevelID of SummarySaleReportRealTime_Data, so
        ''' copying between the two classes needs an explicit conversion in both directions.
        ''' </summary>
        Protected _ProductLevelID As String
        Protected _ProductLevelCode As String
        Protected _ProductLevelName As String
        ''' <summary>
        ''' The five day fields are independent strings; nothing here links them or checks that they
        ''' parse as numbers.
        ''' </summary>
        Protected _OneDay As String
        Protected _TwoDay As String
        Protected _ThreeDay As String
        Protected _FourDay As String
        Protected _FiveDay As String
        ''' <summary>
        ''' Text in place of the DateTime used by the numeric row, so its format is set only by
        ''' whoever fills it.
        ''' </summary>
        Protected _LastTime As String
        Protected _CurrentDay As String
        Protected _CurrentMonth As String
        Protected _OneMonth As String
        Protected _TwoMonth As String
        ''' <summary>
        ''' Fields are Protected, so subclasses may write them directly and bypass the properties.
        ''' </summary>
        Protected _AveragePerMonth As String
        Protected _TargetSale As String
        Protected _DiffTargetSale As String
        Protected _PercentPerMonth As String

        ''' <summary>
        ''' Getter and setter pass the field straight through; assigning Nothing or an empty string
        ''' is accepted.
        ''' </summary>
        Public Property ProductLevelID() As String
            Get
                Return _ProductLevelID
            End Get
            Set(ByVal value As String)
                _ProductLevelID = value
            End Set
        End Property

        Public Property ProductLevelCode() As String
            Get
                Return _ProductLevelCode
            End Get
            Set(ByVal value As String)
                _ProductLevelCode = value
            End Set
        End Property

        Public Property ProductLevelName() As String
            Get
                Return _ProductLevelName
            End Get
            Set(ByVal value As String)
                _ProductLevelName = value
            End Set
        End Property

        Public Property OneDay() As String
            Get
                Return _OneDay
            End Get
            Set(ByVal value As String)
                _OneDay = value
            End Set
        End Property

        Public Property TwoDay() As String
            Get
                Return _TwoDay
            End Get
            Set(ByVal value As String)
                _TwoDay = value
            End Set
        End Property

        Public Property ThreeDay() As String
            Get
                Return _ThreeDay
            End Get
            Set(ByVal value As String)
                _ThreeDay = value
            End Set
        End Property

        Public Property FourDay() As String
            Get
                Return _FourDay
            End Get
            Set(ByVal value As String)
                _FourDay = value
            End Set
        End Property

        Public Property FiveDay() As String
            Get
                Return _FiveDay
            End Get
            Set(ByVal value As String)
                _FiveDay = value
            End Set
        End Property

        Public Property CurrentDay() As String
            Get
                Return _CurrentDay
            End Get
            Set(ByVal value As String)
                _CurrentDay = value
            End Set
        End Property

        Public Property CurrentMonth() As String
            Get
                Return _CurrentMonth
            End Get
            Set(ByVal value As String)
                _CurrentMonth = value
            End Set
        End Property

        ''' <summary>
        ''' LastTime comes after CurrentMonth among the properties but before CurrentDay among the
        ''' fields; names, not positions, tie each property to its field.
        ''' </summary>
        Public Property LastTime() As String
            Get
                Return _LastTime
            End Get
            Set(ByVal value As String)
                _LastTime = value
            End Set
        End Property

        Public Property OneMonth() As String
            Get
                Return _OneMonth
            End Get
            Set(ByVal value As String)
                _OneMonth = value
            End Set
        End Property

        Public Property TwoMonth() As String
            Get
                Return _TwoMonth
            End Get
            Set(ByVal value As String)
                _TwoMonth = value
            End Set
        End Property

        Public Property AveragePerMonth() As String
            Get
                Return _AveragePerMonth
            End Get
            Set(ByVal value As String)
                _AveragePerMonth = value
            End Set
        End Property

        ''' <summary>
        ''' TargetSale, DiffTargetSale and PercentPerMonth are stored separately, so changing one
        ''' never recomputes the others.
        ''' </summary>
        Public Property TargetSale() As String
            Get
                Return _TargetSale
            End Get
            Set(ByVal value As String)
                _TargetSale = value
            End Set
        End Property

        Public Property DiffTargetSale() As String
            Get
                Return _DiffTargetSale
            End Get
            Set(ByVal value As String)
                _DiffTargetSale = value
            End Set
        End Property

        ''' <summary>
        ''' Final pair: like every property here, its name matches a property of
        ''' SummarySaleReportRealTime_Data, which holds the value as a Double.
        ''' </summary>
        Public Property PercentPerMonth() As String
            Get
                Return _PercentPerMonth
            End Get
            Set(ByVal value As String)
                _PercentPerMonth = value
            End Set
        End Property
End Class
