' Stand-in for DbUtilsModule.DbUtils, the point-of-sale system's own helper, which no registry
' serves. It holds only the member this library calls.
Namespace DbUtilsModule
    Public Class DbUtils
        ''' <summary>A quoted SQL date literal such as '2026-12-15', whatever the culture.</summary>
        Public Shared Function FormatDate(ByVal value As Date) As String
            Return "'" & value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "'"
        End Function
    End Class
End Namespace
