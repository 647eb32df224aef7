' Holds one report row in typed form: an Integer level ID, a text code and name, Double figures
' for the day, month, target and percent fields, and a DateTime for LastTime. Every property is a
' plain pass-through to its protected field, so no value is computed, rounded or checked here.
' Lists of these rows form SummarySaleRealTime_Data.SummarySaleData, next to the string-typed
' SummarySaleReportRealTime_Columns.
Imports POSMySql.POSMySqlImportBase
Imports POSMySql.Type.POSTypeImportBase

''' <summary>
''' Required for the containing SummarySaleRealTime_Data to serialize its list of rows with the
''' binary formatter.
''' </summary>
<Serializable()> _
Public Class SummarySaleReportRealTime_Data
        ''' <summary>
        ''' Defaults to 0 on a new instance, so 0 cannot be told apart from an ID that was never
        ''' set.
        ''' </summary>
        Protected _ProductLevelID As Integer
        ''' <summary>
        ''' String fields start as Nothing, not empty, until assigned.
        ''' </summary>
        Protected _ProductLevelCode As String
        Protected _ProductLevelName As String
        ''' <summary>
        ''' Double fields start at 0 and accept NaN, infinities and negatives without complaint.
        ''' </summary>
        Protected _OneDay As Double
        Protected _TwoDay As Double
        Protected _ThreeDay As Double
        Protected _FourDay As Double
        Protected _FiveDay As Double
        ''' <summary>
        ''' Defaults to DateTime.MinValue when never assigned.
        ''' </summary>
        Protected _LastTime As DateTime
        Protected _CurrentDay As Double
        Protected _CurrentMonth As Double
        Protected _OneMonth As Double
        Protected _TwoMonth As Double
        Protected _AveragePerMonth As Double
        Protected _TargetSale As Double
        Protected _DiffTargetSale As Double
        Protected _PercentPerMonth As Double

        Public Property ProductLevelID() As Integer
            Get
                Return _ProductLevelID
            End Get
            Set(ByVal value As Integer)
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

        ''' <summary>
        ''' Each Double setter stores the value as given; for example, setting OneDay to 12.345
        ''' keeps all its digits, so any rounding for display happens outside this class.
        ''' </summary>
        Public Property OneDay() As Double
            Get
                Return _OneDay
            End Get
            Set(ByVal value As Double)
                _OneDay = value
            End Set
        End Property

        Public Property TwoDay() As Double
            Get
                Return _TwoDay
            End Get
            Set(ByVal value As Double)
                _TwoDay = value
            End Set
        End Property

        Public Property ThreeDay() As Double
            Get
                Return _ThreeDay
            End Get
            Set(ByVal value As Double)
                _ThreeDay = value
            End Set
        End Property

        Public Property FourDay() As Double
            Get
                Return _FourDay
            End Get
            Set(ByVal value As Double)
                _FourDay = value
            End Set
        End Property

        Public Property FiveDay() As Double
            Get
                Return _FiveDay
            End Get
            Set(ByVal value As Double)
                _FiveDay = value
            End Set
        End Property

        Public Property CurrentDay() As Double
            Get
                Return _CurrentDay
            End Get
            Set(ByVal value As Double)
                _CurrentDay = value
            End Set
        End Property

        Public Property CurrentMonth() As Double
            Get
                Return _CurrentMonth
            End Get
            Set(ByVal value As Double)
                _CurrentMonth = value
            End Set
        End Property

        ''' <summary>
        ''' The Kind of the assigned DateTime (local, UTC or unspecified) is kept as passed in,
        ''' because no conversion takes place.
        ''' </summary>
        Public Property LastTime() As DateTime
            Get
                Return _LastTime
            End Get
            Set(ByVal value As DateTime)
                _LastTime = value
            End Set
        End Property

        Public Property OneMonth() As Double
            Get
                Return _OneMonth
            End Get
            Set(ByVal value As Double)
                _OneMonth = value
            End Set
        End Property

        Public Property TwoMonth() As Double
            Get
                Return _TwoMonth
            End Get
            Set(ByVal value As Double)
                _TwoMonth = value
            End Set
        End Property

        Public Property AveragePerMonth() As Double
            Get
                Return _AveragePerMonth
            End Get
            Set(ByVal value As Double)
                _AveragePerMonth = value
            End Set
        End Property

        ''' <summary>
        ''' Setting TargetSale leaves DiffTargetSale and PercentPerMonth unchanged; with TargetSale
        ''' 1000 and CurrentMonth 800 on a new row, DiffTargetSale still reads 0 until a caller sets
        ''' it.
        ''' </summary>
        Public Property TargetSale() As Double
            Get
                Return _TargetSale
            End Get
            Set(ByVal value As Double)
                _TargetSale = value
            End Set
        End Property

        Public Property DiffTargetSale() As Double
            Get
                Return _DiffTargetSale
            End Get
            Set(ByVal value As Double)
                _DiffTargetSale = value
            End Set
        End Property

        ''' <summary>
        ''' Last property; like the others it has no side effects, so the order in which a row's
        ''' properties are assigned does not matter.
        ''' </summary>
        Public Property PercentPerMonth() As Double
            Get
                Return _PercentPerMonth
            End Get
            Set(ByVal value As Double)
                _PercentPerMonth = value
            End Set
        End Property
End Class
