' Holds the monthly sales targets for one product level: twelve Double month fields, a stored
' TotalTarget, and the level's Integer ID and name. Every property simply reads or writes its own
' field. Unlike the report row classes, it has no ProductLevelCode field.
Imports POSMySql.POSMySqlImportBase
Imports POSMySql.Type.POSTypeImportBase

''' <summary>
''' Lets instances be binary-serialized along with any object graph that holds them.
''' </summary>
<Serializable()> _
Public Class TargetSale_Data

        ''' <summary>
        ''' Integer, matching SummarySaleReportRealTime_Data.ProductLevelID; the string-typed column
        ''' class needs a conversion to match it.
        ''' </summary>
        Protected _ProductLevelID As Integer
        Protected _ProductLevelName As String
        ''' <summary>
        ''' Month values default to 0, so an unset month and a zero target look the same.
        ''' </summary>
        Protected _January As Double
        Protected _February As Double
        Protected _March As Double
        Protected _April As Double
        Protected _May As Double
        Protected _June As Double
        Protected _July As Double
        Protected _August As Double
        Protected _September As Double
        Protected _October As Double
        Protected _November As Double
        Protected _December As Double
        ''' <summary>
        ''' Stored on its own, not derived: after setting January to 100 and February to 50 on a new
        ''' instance, TotalTarget still returns 0 until it is assigned 150 or any other value.
        ''' </summary>
        Protected _TotalTarget As Double

        Public Property ProductLevelID() As Integer
            Get
                Return _ProductLevelID
            End Get
            Set(ByVal value As Integer)
                _ProductLevelID = value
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

        ''' <summary>
        ''' Month setters accept any Double, including negatives, without validation.
        ''' </summary>
        Public Property January() As Double
            Get
                Return _January
            End Get
            Set(ByVal value As Double)
                _January = value
            End Set
        End Property

        Public Property February() As Double
            Get
                Return _February
            End Get
            Set(ByVal value As Double)
                _February = value
            End Set
        End Property

        Public Property March() As Double
            Get
                Return _March
            End Get
            Set(ByVal value As Double)
                _March = value
            End Set
        End Property

        Public Property April() As Double
            Get
                Return _April
            End Get
            Set(ByVal value As Double)
                _April = value
            End Set
        End Property

        Public Property May() As Double
            Get
                Return _May
            End Get
            Set(ByVal value As Double)
                _May = value
            End Set
        End Property

        Public Property June() As Double
            Get
                Return _June
            End Get
            Set(ByVal value As Double)
                _June = value
            End Set
        End Property

        ''' <summary>
        ''' July through December follow the same plain pattern as the earlier months; no property
        ''' picks a month by number, so callers map a month index to a property themselves.
        ''' </summary>
        Public Property July() As Double
            Get
                Return _July
            End Get
            Set(ByVal value As Double)
                _July = value
            End Set
        End Property

        Public Property August() As Double
            Get
                Return _August
            End Get
            Set(ByVal value As Double)
                _August = value
            End Set
        End Property

        Public Property September() As Double
            Get
                Return _September
            End Get
            Set(ByVal value As Double)
                _September = value
            End Set
        End Property

        Public Property October() As Double
            Get
                Return _October
            End Get
            Set(ByVal value As Double)
                _October = value
            End Set
        End Property

        Public Property November() As Double
            Get
                Return _November
            End Get
            Set(ByVal value As Double)
                _November = value
            End Set
        End Property

        Public Property December() As Double
            Get
                Return _December
            End Get
            Set(ByVal value As Double)
                _December = value
            End Set
        End Property

        ''' <summary>
        ''' Changing a month property never updates this value, and setting it never spreads a total
        ''' across the months.
        ''' </summary>
        Public Property TotalTarget() As Double
            Get
                Return _TotalTarget
            End Get
            Set(ByVal value As Double)
                _TotalTarget = value
            End Set
        End Property
End Class
