Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSReportClass

''' <summary>
''' Prints the real-time shop summary of the database that the connection string names:
''' mono Example.exe "Server=127.0.0.1;Database=posreport_test;Uid=posreport;Pwd=posreport;SslMode=None"
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        ' The Using block closes the connection even when the report call throws. With no
        ' argument, args(0) fails before any connection is made.
        Using cnn As New MySqlConnection(args(0))
            cnn.Open()
            ' Only the first element of the returned collection is read, so an empty result throws
            ' here rather than printing nothing.
            Dim report As SummarySaleRealTime_Data = ClsSaleReports.SummarySaleReportRealTime(New CDBUtil, cnn)(0)
            Dim c As SummarySaleReportRealTime_Columns = report.SummarySaleColumn(0)
            ' The captions come from the first SummarySaleColumn entry and use the same field
            ' order as the data rows below, so each tab-separated caption sits over its value.
            Console.WriteLine(String.Join(vbTab, c.ProductLevelName, c.FiveDay, c.FourDay, c.ThreeDay, c.TwoDay, c.OneDay, c.CurrentDay,
                                          c.TwoMonth, c.OneMonth, c.CurrentMonth, c.AveragePerMonth, c.TargetSale, c.DiffTargetSale, c.PercentPerMonth))
            For Each d As SummarySaleReportRealTime_Data In report.SummarySaleData
                ' Only the average and the percentage are given two decimals; the other fields
                ' print with their default formatting.
                Console.WriteLine(String.Join(vbTab, d.ProductLevelName, d.FiveDay, d.FourDay, d.ThreeDay, d.TwoDay, d.OneDay, d.CurrentDay,
                                              d.TwoMonth, d.OneMonth, d.CurrentMonth, d.AveragePerMonth.ToString("0.00"), d.TargetSale, d.DiffTargetSale, d.PercentPerMonth.ToString("0.00")))
            Next
        End Using
    End Sub
End Module
