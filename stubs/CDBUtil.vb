' Stand-in for POSMySQL.POSControl.CDBUtil, the point-of-sale system's own database helper, which
' no registry serves. It holds only the members this library calls and runs them through MySql.Data
' on the caller's open connection.
Imports System.Data
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        ''' <summary>The rows of a query, read on the caller's open connection.</summary>
        Public Function List(ByVal sql As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using adapter As New MySqlDataAdapter(sql, objCnn)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        ''' <summary>Runs a statement that returns no rows on the caller's open connection.</summary>
        Public Sub sqlExecute(ByVal sql As String, ByVal objCnn As MySqlConnection)
            Using cmd As New MySqlCommand(sql, objCnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
