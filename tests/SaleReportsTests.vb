Imports Xunit

''' <summary>
''' Tests that monthly shop targets written through ClsSaleReports come back summed per year and
''' that deleting one year's targets leaves other years untouched.
''' </summary>
Public Class SaleReportsTests
    <Fact>
    Public Sub InsertTargetThenTargetSaleThenDeleteTarget()
        Using db As New Db
            db.Add("productlevel", "ProductLevelID,ProductLevelCode,ProductLevelName", 2, "S01", "Siam")
            ClsSaleReports.InsertTarget(db.Util, db.Cnn, 2, New Date(2026, 1, 1), 1000D)
            ClsSaleReports.InsertTarget(db.Util, db.Cnn, 2, New Date(2026, 3, 1), 2500.5D)
            ' The March 2025 target is outside 2026, so it shows whether both the yearly report
            ' and the delete filter by year.
            ClsSaleReports.InsertTarget(db.Util, db.Cnn, 2, New Date(2025, 3, 1), 700D)

            ' Single() fails unless shop 2 yields exactly one row, even though it has several
            ' targets.
            Dim shop As TargetSale_Data = ClsSaleReports.TargetSale(db.Util, db.Cnn, 2, 2026).Single()
            ' The name joins code and name with a bare colon, unlike the real-time report's "S01 :
            ' Siam".
            Assert.Equal("S01:Siam", shop.ProductLevelName)
            Assert.Equal(1000, shop.January)
            ' A month with no target is expected to read as zero.
            Assert.Equal(0, shop.February)
            Assert.Equal(2500.5, shop.March)
            ' The total adds up only the 2026 months: 1000 + 2500.5 = 3500.5, without the 700 from
            ' 2025.
            Assert.Equal(3500.5, shop.TotalTarget)

            ClsSaleReports.DeleteTarget(db.Util, db.Cnn, 2, 2026)
            ' After the delete, the shop still gives one row with a zero total.
            Assert.Equal(0, ClsSaleReports.TargetSale(db.Util, db.Cnn, 2, 2026).Single().TotalTarget)
            Assert.Equal(700, ClsSaleReports.TargetSale(db.Util, db.Cnn, 2, 2025).Single().March)
        End Using
    End Sub
End Class

Public Class SummarySaleReportRealTimeTests
    ''' <summary>
    ''' Date.Today is read once, so the seeded sales and every expectation use the same day even if
    ''' the test runs past midnight.
    ''' </summary>
    Private Shared ReadOnly Today As Date = Date.Today
    ''' <summary>
    ''' The sales fall on today and on one, two and five days back, plus one and two months back, so
    ''' each day and month column has a known value. Shop 3 has a single sale two days back.
    ''' </summary>
    Private Shared ReadOnly Sales As (Shop As Integer, Day As Date, Amount As Double)() = {
        (2, Today, 100), (2, Today.AddDays(-1), 200), (2, Today.AddDays(-5), 50),
        (2, Today.AddMonths(-1), 1000), (2, Today.AddMonths(-2), 500), (3, Today.AddDays(-2), 300)}

    ''' <summary>A shop's sales before today in the month of the given day.</summary>
    Private Shared Function MonthSales(ByVal shop As Integer, ByVal month As Date) As Double
        ' Today's sale is left out. On the 10th, shop 2 gets 200 + 50 = 250. On the 3rd, the sale
        ' five days back falls in the previous month instead.
        Return Sales.Where(Function(s) s.Shop = shop AndAlso s.Day < Today AndAlso s.Day.Month = month.Month AndAlso s.Day.Year = month.Year).Sum(Function(s) s.Amount)
    End Function

    ''' <summary>
    ''' Shops Siam (2) and Chiang Mai (3), the sales above, and a target of 1,000 for Siam on the
    ''' first of this month (the one on the second does not count).
    ''' </summary>
    <Fact>
    Public Sub GivesDaysMonthsEstimateAndTargetPerShopWithCaptionsAndSumTotal()
        Dim report As SummarySaleRealTime_Data
        Using db As New Db
            db.Add("productlevel", "ProductLevelID,ProductLevelCode,ProductLevelName", 2, "S01", "Siam")
            db.Add("productlevel", "ProductLevelID,ProductLevelCode,ProductLevelName", 3, "S02", "Chiang Mai")
            For Each sale In Sales
                db.Add("summarysalebydate", "ProductLevelID,SaleDate,SalePrice", sale.Shop, sale.Day, sale.Amount)
            Next
            db.Add("producttargetshop", "ProductLevelID,TargetDate,Target", 2, New Date(Today.Year, Today.Month, 1), 1000)
            ' The 9000 target is dated the second, so the expected target stays 1000.
            db.Add("producttargetshop", "ProductLevelID,TargetDate,Target", 2, New Date(Today.Year, Today.Month, 2), 9000)
            report = ClsSaleReports.SummarySaleReportRealTime(db.Util, db.Cnn).Single()
        End Using

        Dim captions As SummarySaleReportRealTime_Columns = report.SummarySaleColumn.Single()
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        ' Both day captions use dd/MM/yy, and the month caption uses the full month name in the
        ' invariant culture.
        Assert.Equal(Today.AddDays(-5).ToString("dd/MM/yy", inv) & "|" & Today.ToString("dd/MM/yy", inv) & "|" & Today.AddMonths(-2).ToString("MMMM", inv),
                     captions.FiveDay & "|" & captions.CurrentDay & "|" & captions.TwoMonth)

        Dim rows As List(Of SummarySaleReportRealTime_Data) = report.SummarySaleData
        ' Rows are expected in the order Siam, Chiang Mai, then the SumTotal row.
        Dim siam As SummarySaleReportRealTime_Data = rows(0)
        Dim current As Double = MonthSales(2, Today)
        Assert.Equal("S01 : Siam", siam.ProductLevelName)
        Assert.Equal({100.0, 200, 0, 0, 0, 50}, {siam.CurrentDay, siam.OneDay, siam.TwoDay, siam.ThreeDay, siam.FourDay, siam.FiveDay})
        Assert.Equal({current, MonthSales(2, Today.AddMonths(-1)), MonthSales(2, Today.AddMonths(-2))}, {siam.CurrentMonth, siam.OneMonth, siam.TwoMonth})
        Assert.Equal(300, rows(1).TwoDay)

        Dim days As Integer = Sales.Count(Function(s) s.Shop = 2 AndAlso s.Day < Today AndAlso s.Day.Month = Today.Month AndAlso s.Day.Year = Today.Year)
        ' The estimate is month sales times days in the month, divided by the number of earlier
        ' sales this month, rounded to 2 places, or 0 with none. For example, 250 over 2 sales in
        ' a 30-day month gives 3750.
        Assert.Equal(If(days = 0, 0, Math.Round(current * Date.DaysInMonth(Today.Year, Today.Month) / days, 2)), siam.AveragePerMonth)
        ' Diff is month sales minus target, and percent is month sales divided by target times
        ' 100.
        Assert.Equal({1000, current - 1000, current / 1000 * 100}, {siam.TargetSale, siam.DiffTargetSale, siam.PercentPerMonth})
        ' Chiang Mai has no target, so zeros are expected rather than a division by zero.
        Assert.Equal({0.0, 0, 0}, {rows(1).TargetSale, rows(1).DiffTargetSale, rows(1).PercentPerMonth})

        Dim sum As SummarySaleReportRealTime_Data = rows(2)
        Dim allCurrent As Double = current + MonthSales(3, Today)
        Assert.Equal("SumTotal :", sum.ProductLevelName)
        ' The total row sums across shops: today's 100 comes from Siam, two days back gives 300
        ' from Chiang Mai, and the 1000 target comes from Siam alone.
        Assert.Equal({100.0, 300, allCurrent, 1000, allCurrent - 1000, allCurrent / 1000 * 100}, {sum.CurrentDay, sum.TwoDay, sum.CurrentMonth, sum.TargetSale, sum.DiffTargetSale, sum.PercentPerMonth})
        ' The comparison uses 2 decimal places because each shop's estimate is rounded separately.
        Assert.Equal(siam.AveragePerMonth + rows(1).AveragePerMonth, sum.AveragePerMonth, 2)
    End Sub
End Class
