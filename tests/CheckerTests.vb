Imports Xunit

Public Class CheckerTests
    ''' <summary>
    ''' Builds a one-row table of untyped (string) columns named from the comma-separated list. The
    ''' values must match those columns in count and order.
    ''' </summary>
    Private Shared Function Table(ByVal columns As String, ByVal ParamArray values() As Object) As DataTable
        Dim dt As New DataTable
        For Each name As String In columns.Split(","c)
            dt.Columns.Add(name)
        Next
        dt.Rows.Add(values)
        Return dt
    End Function

    <Fact>
    Public Sub PrepareHeaderCheckerFillsShowAndReportByWeekday()
        Dim dt As DataTable = Table("ProductCode,ProductName,Monday,Tueday,Wednesday,Thursday,Friday,Saturday,Sunday,TotalAverageTime",
                                    "P1", "Rice", "1", "2", "3", "4", "5", "6", DBNull.Value, "3.5")
        Dim ds As New DataSet
        Dim err As String = ""
        ' ds starts empty, and the call is expected to add exactly two tables, "Show" and then
        ' "Report".
        Assert.True(New ClsChecker().Prepare_header_checker(err, ds, dt))
        Assert.Equal({"Show", "Report"}, ds.Tables.Cast(Of DataTable).Select(Function(t) t.TableName))
        Assert.Equal("Code,Name,Monday,Tuesday,Wednesday,Thursday,Friday,Saturday,Sunday,Average",
                     String.Join(",", ds.Tables(1).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
        ' The DBNull Sunday cell joins as an empty field, which gives the "||" between 6 and 3.5.
        Assert.Equal("P1|Rice|1|2|3|4|5|6||3.5", String.Join("|", ds.Tables(0).Rows(0).ItemArray))
        ' The two tables differ only in their columns. Their rows carry identical values.
        Assert.Equal(ds.Tables(0).Rows(0).ItemArray, ds.Tables(1).Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub PrepareHeaderCheckerByProductsFillsTheProcessTimes()
        Dim dt As DataTable = Table("ReceiptNumber,TableID,ProductCode,ProductName,TotalAmount,ProcessNo,ProcessAmount,StartTime,FinishTime,ProcessTime",
                                    "R1", "7", "P1", "Rice", "3", "1", "2", "12:00", "12:10", "10")
        Dim ds As New DataSet
        Dim err As String = ""
        Assert.True(New ClsChecker().Prepare_header_checkerByProducts(err, ds, dt))
        ' In the Show table TotalAmount becomes "All Qty", ProcessNo becomes "No" and
        ' ProcessAmount becomes "Qty". The other names pass through unchanged.
        Assert.Equal("ReceiptNumber,TableID,ProductCode,ProductName,All Qty,No,Qty,StartTime,FinishTime,ProcessTime",
                     String.Join(",", ds.Tables("Show").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
        Assert.Equal("R1|7|P1|Rice|3|1|2|12:00|12:10|10", String.Join("|", ds.Tables("Report").Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub ACallersTableWithoutAColumnGivesFalseAndTheError()
        Dim ds As New DataSet
        Dim err As String = ""
        ' When required columns are missing, the method returns False and names a missing column
        ' in err, which is passed by reference. err is cleared before the second call so that the
        ' next Contains checks only that call's message.
        Assert.False(New ClsChecker().Prepare_header_checker(err, ds, Table("ProductCode,ProductName", "P1", "Rice")))
        Assert.Contains("Monday", err)
        err = ""
        Assert.False(New ClsChecker().Prepare_header_checkerByProducts(err, ds, Table("ReceiptNumber", "R1")))
        Assert.Contains("TableID", err)
    End Sub
End Class
