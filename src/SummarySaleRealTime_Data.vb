' Bundles two report lists into one serializable object: SummarySaleReportRealTime_Data rows with
' numeric and DateTime fields, and SummarySaleReportRealTime_Columns rows holding the same fields
' as strings.
Imports System.Collections.Generic

Imports POSMySql.POSMySqlImportBase
Imports POSMySql.Type.POSTypeImportBase

<Serializable()> _
Public Class SummarySaleRealTime_Data
    Protected _SummarySaleData As List(Of SummarySaleReportRealTime_Data)
    ''' <summary>
    ''' Backing field for SummarySaleColumn despite its spelling; both fields stay Nothing until
    ''' set, and the getters return the stored list itself.
    ''' </summary>
    Protected _SmmarySaleColumn As List(Of SummarySaleReportRealTime_Columns)

    Public Property SummarySaleData() As List(Of SummarySaleReportRealTime_Data)
        Get
            Return _SummarySaleData
        End Get
        Set(ByVal value As List(Of SummarySaleReportRealTime_Data))
            _SummarySaleData = value
        End Set
    End Property

    Public Property SummarySaleColumn() As List(Of SummarySaleReportRealTime_Columns)
        Get
            Return _SmmarySaleColumn
        End Get
        Set(ByVal value As List(Of SummarySaleReportRealTime_Columns))
            _SmmarySaleColumn = value
        End Set
    End Property
End Class
