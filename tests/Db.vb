Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports Xunit

' The tests share one database, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens the test database named by POSREPORT_DB (by default a MariaDB server on this machine),
''' empties its tables and lays the rows a test needs, as parameters.
''' </summary>
Public Class Db
    Implements IDisposable

    Public ReadOnly Util As New CDBUtil
    Public ReadOnly Cnn As MySqlConnection

    Public Sub New()
        Dim cs As String = Environment.GetEnvironmentVariable("POSREPORT_DB")
        If String.IsNullOrEmpty(cs) Then cs = "Server=127.0.0.1;Database=posreport_test;Uid=posreport;Pwd=posreport;SslMode=None"
        Cnn = New MySqlConnection(cs)
        Cnn.Open()
        For Each table As DataRow In Util.List("SHOW TABLES", Cnn).Rows
            Util.sqlExecute("DELETE FROM " & table(0), Cnn)
        Next
    End Sub

    ''' <summary>Inserts one row: Add("tableno", "TableID,TableName", 1, "T1").</summary>
    Public Sub Add(ByVal table As String, ByVal columns As String, ByVal ParamArray values() As Object)
        Dim names As New List(Of String)
        For i As Integer = 0 To values.Length - 1
            names.Add("@p" & i)
        Next
        Using cmd As New MySqlCommand("INSERT INTO " & table & " (" & columns & ") VALUES (" & String.Join(",", names) & ")", Cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue(names(i), values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cnn.Dispose()
    End Sub
End Class
