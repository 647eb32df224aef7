' Builds the data behind two sales screens from MySQL tables: a real-time summary of sales per
' shop, and a yearly grid of monthly sales targets per shop, plus helpers that insert and delete
' target rows. For the summary, SummarySaleReportRealTime calls GetSummarySaleData to run several
' aggregate queries into named tables of one DataSet. It then calls GenarateColumn to build a
' header row of labels and dates, and GenarateSaleReportRealTime to look up each shop in those
' tables by name, producing one row per shop plus a total row. TargetSale follows the same pattern
' with GetTargetSaleData, turning per-month target rows into twelve month fields per shop. All
' members are Shared, and every query runs on the connection the caller passes in.
Imports POSMySQL.POSControl
Imports DbUtilsModule.DbUtils

<Serializable()> _
Public Class ClsSaleReports
    ''' <summary>
    ''' Returns a one-element list whose single item holds both the header row and the data rows, so
    ''' a caller binds one object. The queries run first, and the data rows are built from the
    ''' DataSet tables by the names GetSummarySaleData gives them.
    ''' </summary>
    Public Shared Function SummarySaleReportRealTime(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection) As List(Of SummarySaleRealTime_Data)
        Dim lsData As New List(Of SummarySaleRealTime_Data)
        Dim dsData As New DataSet
        dsData = GetSummarySaleData(objDB, objCnn)
        Dim data As New SummarySaleRealTime_Data
        data.SummarySaleColumn = GenarateColumn()
        ' The header and the data each take their dates from their own reading of Now; they line
        ' up because both use the same offsets, 0 to 5 days back and 0 to 2 months back.
        data.SummarySaleData = GenarateSaleReportRealTime(dsData)
        lsData.Add(data)
        Return lsData
    End Function

    ''' <summary>
    ''' Builds one TargetSale_Data per shop returned by GetTargetSaleData, filling each month from
    ''' the target rows of targetYear. A productlevelID above zero limits the list to that shop.
    ''' Shops with no targets still appear, with every month set to 0.
    ''' </summary>
    Public Shared Function TargetSale(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal productlevelID As Integer, ByVal targetYear As Integer) As List(Of TargetSale_Data)
        Dim dsData As New DataSet
        Dim dtShop As New DataTable
        Dim dtTarget As New DataTable
        Dim strCriteria As String
        Dim vrData() As DataRow

        Dim lsData As New List(Of TargetSale_Data)
        Dim SummaryTototalTarget As Double = 0

        strCriteria = ""
        dsData = GetTargetSaleData(objDB, objCnn, productlevelID, targetYear)
        dtShop = dsData.Tables("dtShop")
        dtTarget = dsData.Tables("dtTarget")

        ' dtShop drives the loop, so the list follows its ORDER BY ProductLevelID, and an empty
        ' shop table yields an empty list.
        For i = 0 To dtShop.Rows.Count - 1
            Dim totalTarget As Double = 0

            Dim data As New TargetSale_Data
            data.ProductLevelID = dtShop.Rows(i)("ProductLevelID")
            data.ProductLevelName = dtShop.Rows(i)("ProductLevelCode") & ":" & dtShop.Rows(i)("ProductLevelName")
            'Get Target January
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '01' And TargetYear=" & targetYear
            ' Each month lookup filters the in-memory target table by shop, month and year; only
            ' the first matching row is read, so duplicate target rows for one shop and month
            ' contribute just one value.
            vrData = dtTarget.Select(strCriteria)
            ' An empty Select result has upper bound -1, so this branch runs only when at least
            ' one row matched; otherwise the month is 0 and adds nothing to the total.
            If vrData.GetUpperBound(0) >= 0 Then
                data.January = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.January = 0
            End If

            'Get Target February
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '02' And TargetYear=" & targetYear
            vrData = dtTarget.Select(strCriteria)
            If vrData.GetUpperBound(0) >= 0 Then
                data.February = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.February = 0
            End If

            'Get Target March
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '03' And TargetYear=" & targetYear
            vrData = dtTarget.Select(strCriteria)
            If vrData.GetUpperBound(0) >= 0 Then
                data.March = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.March = 0
            End If

            'Get Target April
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '04' And TargetYear=" & targetYear
            vrData = dtTarget.Select(strCriteria)
            If vrData.GetUpperBound(0) >= 0 Then
                data.April = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.April = 0
            End If

            'Get Target May
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '05' And TargetYear=" & targetYear
            vrData = dtTarget.Select(strCriteria)
            If vrData.GetUpperBound(0) >= 0 Then
                data.May = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.May = 0
            End If

            'Get Target June
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '06' And TargetYear=" & targetYear
            vrData = dtTarget.Select(strCriteria)
            If vrData.GetUpperBound(0) >= 0 Then
                data.June = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.June = 0
            End If

            'Get Target July
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '07' And TargetYear=" & targetYear
            vrData = dtTarget.Select(strCriteria)
            If vrData.GetUpperBound(0) >= 0 Then
                data.July = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.July = 0
            End If

            'Get Target August
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '08' And TargetYear=" & targetYear
            vrData = dtTarget.Select(strCriteria)
            If vrData.GetUpperBound(0) >= 0 Then
                data.August = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.August = 0
            End If

            'Get Target September
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '09' And TargetYear=" & targetYear
            vrData = dtTarget.Select(strCriteria)
            If vrData.GetUpperBound(0) >= 0 Then
                data.September = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.September = 0
            End If

            'Get Target October
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '10' And TargetYear=" & targetYear
            vrData = dtTarget.Select(strCriteria)
            If vrData.GetUpperBound(0) >= 0 Then
                data.October = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.October = 0
            End If

            'Get Target November
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '11' And TargetYear=" & targetYear
            vrData = dtTarget.Select(strCriteria)
            If vrData.GetUpperBound(0) >= 0 Then
                data.November = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.November = 0
            End If

            'Get Target December
            strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TargetMonth = '12' And TargetYear=" & targetYear
            ' The twelve blocks differ only in the month literal and the target field. A change to
            ' one month needs both the field assignment and the totalTarget addition, so that
            ' TotalTarget stays the sum of the months shown.
            vrData = dtTarget.Select(strCriteria)
            If vrData.GetUpperBound(0) >= 0 Then
                data.December = vrData(0)("Target")
                totalTarget += vrData(0)("Target")
            Else
                data.December = 0
            End If

            ' TotalTarget is stored as formatted text. For example, 1200.5 in January and 800 in
            ' March with no other months give 2000.5, shown as "2,000.50".
            data.TotalTarget = Format(totalTarget, "##,##0.00")
            SummaryTototalTarget += totalTarget

            lsData.Add(data)
        Next

        Return lsData
    End Function

    ''' <summary>
    ''' Issues a DELETE on producttargetshop, matching the productlevelid column against the ShopID
    ''' argument and the CONCAT(targetdate) expression against targetYear. It returns True whatever
    ''' sqlExecute reports, so the result says nothing about how many rows were removed.
    ''' </summary>
    Public Shared Function DeleteTarget(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal ShopID As Integer, ByVal targetYear As Integer) As Boolean
        Dim strSQL As String
        strSQL = "DELETE FROM producttargetshop WHERE productlevelid=" & ShopID & " And CONCAT(targetdate)=" & targetYear
        Call objDB.sqlExecute(strSQL, objCnn)
        Return True
    End Function

    ''' <summary>
    ''' Adds one target row for a shop, with TargetMonth passed through FormatDate as the
    ''' TargetDate. TargetSale reads targets by month() and year() of TargetDate, while the
    ''' summary's target query compares TargetDate for equality with the first-of-month value it
    ''' formats. Returns True regardless of what sqlExecute reports.
    ''' </summary>
    Public Shared Function InsertTarget(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal ProLevelID As Integer, ByVal TargetMonth As Date, ByVal Target As Decimal) As Boolean
        Dim strSQL As String
        strSQL = "INSERT INTO producttargetshop(ProductLevelID,TargetDate,Target)VALUES(" & ProLevelID & "," & FormatDate(TargetMonth) & "," & Target & ")"
        Call objDB.sqlExecute(strSQL, objCnn)
        Return True
    End Function

    ''' <summary>
    ''' Runs six queries and stores each result as a named DataTable in one DataSet.
    ''' GenarateSaleReportRealTime finds them by these names (ShopList, DtMonth, DtDay, dtTarget,
    ''' dtAmountDay, dtCurrentSale), so renaming one here breaks the lookup there.
    ''' </summary>
    Private Shared Function GetSummarySaleData(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection) As DataSet
        Dim strSQL As String
        Dim dsreturn As New DataSet
        Dim dtShopList As New DataTable
        Dim dtMonth As New DataTable
        Dim dtDay As New DataTable
        Dim dtTarget As New DataTable
        Dim dtAmountDay As New DataTable
        Dim dtCurrentSale As New DataTable
        ' AddYears(0), AddMonths(0) and AddDays(0) return the same instant, so currentDate,
        ' currentMonth and currentDay all hold the current date and time; they differ only in how
        ' they are later formatted.
        Dim currentDate As Date = Now.AddYears(0) 'current year
        Dim currentMonth As Date = currentDate.AddMonths(0) 'current month
        Dim currentDay As Date = currentDate.AddDays(0) 'today
        Dim myCultureInfo As System.Globalization.CultureInfo

        'Daily
        myCultureInfo = Globalization.CultureInfo.InvariantCulture
        'Monthly
        Dim first_date_of_lastmonth As New Date(currentDate.AddMonths(-2).Year, currentDate.AddMonths(-2).Month, 1)
        ' The month window starts on day 1 two months back (in the fifth month of a year, day 1 of
        ' the third) and ends one day before now. DtMonth therefore holds up to three months per
        ' shop, and today's sales are outside the current-month total.
        Dim last_date_of_currentmonth As Date = currentDate.AddDays(-1)

        ' Get Shop
        strSQL = "Select productlevelid,productlevelcode,productlevelname from productlevel"
        ' Only shop-flagged, non-deleted product levels become report rows; every later table is
        ' joined to this list by ProductLevelID during the lookups.
        strSQL &= " Where  Deleted=0 And IsShop=1"
        strSQL &= " order by productlevelid,productlevelcode"
        dtShopList = objDB.List(strSQL, objCnn)
        dtShopList.TableName = "ShopList"
        dsreturn.Tables.Add(dtShopList)

        'Get Month from 1 time
        strSQL = "select p.productlevelid,p.productlevelcode,p.productlevelname,month(sd.saledate)as salemonth,year(sd.saledate)as saleyear,sum(sd.saleprice)as totalsale"
        strSQL &= " from summarysalebydate sd inner join productlevel p on sd.Productlevelid=p.productlevelid"
        'Get data per previous month and current month
        strSQL &= " where p.isShop=1 and sd.saledate>=" & FormatDate(first_date_of_lastmonth)
        strSQL &= " and sd.saledate <=" & FormatDate(last_date_of_currentmonth)
        strSQL &= " group by p.productlevelid,p.productlevelcode,p.productlevelname,month(sd.saledate),year(sd.saledate)"
        strSQL &= " order by productlevelcode"
        dtMonth = objDB.List(strSQL, objCnn)
        dtMonth.TableName = "DtMonth"
        dsreturn.Tables.Add(dtMonth)

        'Get 5 day (day)
        strSQL = "select pl.ProductLevelID,pl.ProductLevelCode,pl.ProductLevelName,smd.SaleDate,DAY(smd.SaleDate) AS SaleDay,MONTH(smd.SaleDate) AS SaleMonth,YEAR(smd.SaleDate) AS SaleYear,SUM(smd.SalePrice) As TotalSale" & _
                " from summarysalebydate smd inner join productlevel pl on smd.ProductLevelID=pl.ProductLevelID" & _
                " where pl.Deleted=0 and smd.Saledate >=" & FormatDate(currentDate.AddDays(-5)) & _
                " and smd.SaleDate <=" & FormatDate(currentDate.AddDays(0)) & _
                " group by pl.ProductLevelID,pl.ProductLevelCode,pl.ProductLevelName,smd.SaleDate" & _
                " order by pl.productLevelCode"
        ' DtDay covers the dates from five days back through today and groups by SaleDate, so each
        ' level has at most one row per date. It filters on Deleted only, so rows for non-shop
        ' levels may be present, but they are never matched because lookups use ShopList ids.
        dtDay = objDB.List(strSQL, objCnn)
        dtDay.TableName = "DtDay"
        dsreturn.Tables.Add(dtDay)

        'Target Month
        strSQL = "select pl.ProductLevelID,sum(pt.target) as TotalTarget from producttargetshop pt, productlevel pl where pt.productlevelID=pl.productlevelID and pl.Deleted=0 and pt.TargetDate=" & FormatDate(currentDate.AddMonths(0).AddDays(-currentDate.Day + 1)) & " group by pl.ProductLevelID"
        ' AddDays(-currentDate.Day + 1) moves back to day 1 of this month; on day 17, for example,
        ' it subtracts 16. Targets are summed per shop for that exact TargetDate.
        dtTarget = objDB.List(strSQL, objCnn)
        dtTarget.TableName = "dtTarget"
        dsreturn.Tables.Add(dtTarget)

        'Amount Day from first day to current day
        ' amount counts summarysalebydate rows for the shop in the current month, with today left
        ' out. It equals the number of sale days only when the table holds one row per shop per
        ' date. It is the divisor of the month-end estimate.
        strSQL = "select productlevelid,count(saledate)as amount from summarysalebydate  where year(saledate)='" & currentDay.ToString("yyyy", myCultureInfo) & "' and month(saledate)='" & Format(currentMonth, "MM") & "' and saledate not in(" & FormatDate(currentDay) & ") group by productlevelid,month(saledate)"
        ' Grouping by month as well as by shop still yields one row per shop, because the WHERE
        ' clause already fixes a single month.
        dtAmountDay = objDB.List(strSQL, objCnn)
        dtAmountDay.TableName = "dtAmountDay"
        dsreturn.Tables.Add(dtAmountDay)

        'Current Sale Month
        ' Month-to-date sales also leave today out, so the estimate divides sales and counted days
        ' over the same span.
        strSQL = "select productlevelid,sum(saleprice)as CurrentSaleMonth from summarysalebydate where year(saledate)='" & currentDay.ToString("yyyy", myCultureInfo) & "' and month(saledate)='" & Format(currentMonth, "MM") & "' and saledate not in(" & FormatDate(currentDay) & ") group by productlevelid"
        ' A shop with no sales yet this month, apart from today, has no row here and is treated as
        ' 0 by the report builder.
        dtCurrentSale = objDB.List(strSQL, objCnn)
        dtCurrentSale.TableName = "dtCurrentSale"
        dsreturn.Tables.Add(dtCurrentSale)

        Return dsreturn
    End Function
    ''' <summary>
    ''' Builds the single header row: fixed labels for the text columns, dd/MM/yy dates for the six
    ''' day columns and full month names for the three month columns. The invariant culture makes
    ''' the headers read the same on any server locale. Its day and month offsets must match those
    ''' GenarateSaleReportRealTime uses for the values under them.
    ''' </summary>
    Private Shared Function GenarateColumn() As List(Of SummarySaleReportRealTime_Columns)
        Dim lsData As New List(Of SummarySaleReportRealTime_Columns)
        Dim currentDate As Date = Now.AddYears(0) 'current year
        Dim currentMonth As Date = currentDate.AddMonths(0) 'current month
        Dim oneMonth As Date = currentDate.AddMonths(-1) 'lastmonth
        Dim twoMonth As Date = currentDate.AddMonths(-2)
        Dim currentDay As Date = currentDate.AddDays(0) 'today
        Dim oneDay As Date = currentDate.AddDays(-1)
        Dim twoDay As Date = currentDate.AddDays(-2)
        Dim threeDay As Date = currentDate.AddDays(-3)
        Dim fourDay As Date = currentDate.AddDays(-4)
        Dim fiveDay As Date = currentDate.AddDays(-5)
        Dim myCultureInfo As System.Globalization.CultureInfo
        'Daily
        myCultureInfo = Globalization.CultureInfo.InvariantCulture

        Dim data As New SummarySaleReportRealTime_Columns
        data.ProductLevelID = "ID"
        data.ProductLevelCode = "Code"
        data.ProductLevelName = "Branch"
        data.FiveDay = fiveDay.ToString("dd/MM/yy", myCultureInfo)
        data.FourDay = fourDay.ToString("dd/MM/yy", myCultureInfo)
        data.ThreeDay = threeDay.ToString("dd/MM/yy", myCultureInfo)
        data.TwoDay = twoDay.ToString("dd/MM/yy", myCultureInfo)
        data.OneDay = oneDay.ToString("dd/MM/yy", myCultureInfo)
        ' LastTime receives only this label; the data rows never set a value for it.
        data.LastTime = "lastTime"
        data.CurrentDay = currentDay.ToString("dd/MM/yy", myCultureInfo)
        data.CurrentMonth = currentMonth.ToString("MMMM", myCultureInfo)
        data.OneMonth = oneMonth.ToString("MMMM", myCultureInfo)
        data.TwoMonth = twoMonth.ToString("MMMM", myCultureInfo)
        data.AveragePerMonth = "Estimate"
        data.TargetSale = "Target"
        data.DiffTargetSale = "Diff"
        data.PercentPerMonth = "%"
        lsData.Add(data)
        Return lsData
    End Function
    ''' <summary>
    ''' Turns the query tables into display rows. For each shop in ShopList it looks up day totals
    ''' in DtDay, month totals in DtMonth, the month-to-date sale and day count for the estimate,
    ''' and the month target, then appends one total row. Lookups use DataTable.Select with filter
    ''' strings, and a missing row yields 0 for that cell.
    ''' </summary>
    Private Shared Function GenarateSaleReportRealTime(ByVal dsData As DataSet) As List(Of SummarySaleReportRealTime_Data)
        Dim currentDate As Date = Now.AddYears(0) 'current year
        Dim currentMonth As Date = currentDate.AddMonths(0) 'current month
        Dim oneMonth As Date = currentDate.AddMonths(-1) 'lastmonth
        Dim twoMonth As Date = currentDate.AddMonths(-2)
        Dim currentDay As Date = currentDate.AddDays(0) 'today
        Dim oneDay As Date = currentDate.AddDays(-1)
        Dim twoDay As Date = currentDate.AddDays(-2)
        Dim threeDay As Date = currentDate.AddDays(-3)
        Dim fourDay As Date = currentDate.AddDays(-4)
        Dim fiveDay As Date = currentDate.AddDays(-5)
        Dim myCultureInfo As System.Globalization.CultureInfo
        'Daily
        myCultureInfo = Globalization.CultureInfo.InvariantCulture
        Dim strCriteria As String
        Dim vrData() As DataRow
        Dim totalDay As Integer
        Dim i As Integer
        Dim lsData As New List(Of SummarySaleReportRealTime_Data)
        Dim dtMonth As New DataTable
        Dim dtDay As New DataTable
        Dim dtTarget As New DataTable
        Dim dtShop As New DataTable
        Dim dtData As New DataTable
        Dim dtAmountDay As New DataTable
        Dim dtCurrentSale As New DataTable

        '========Get Data=============
        dtMonth = dsData.Tables("DtMonth")
        dtDay = dsData.Tables("DtDay")
        dtTarget = dsData.Tables("dtTarget")
        dtShop = dsData.Tables("ShopList")
        dtData = dsData.Tables("tData")

        dtAmountDay = dsData.Tables("dtAmountDay")

        dtCurrentSale = dsData.Tables("dtCurrentSale")

        ' Column totals accumulate across the shop loop and feed the SumTotal row appended after
        ' it.
        Dim Summary5dayTotal As Double = 0
        Dim Summary4dayTotal As Double = 0
        Dim Summary3dayTotal As Double = 0
        Dim Summary2dayTotal As Double = 0
        Dim Summary1dayTotal As Double = 0
        Dim SummaryCurrentDayTotal As Double = 0
        Dim SummaryCurrentMonth As Double = 0
        Dim SummaryCurrentSaleMonth As Double = 0
        Dim SummaryEstimatePer1Month As Double = 0
        Dim amountDay As Integer = 0
        Dim SummaryEstimatePer1MonthAll As Double = 0
        Dim SummaryTargetSale As Double = 0
        Dim SummarySaleDay As Double = 0
        Dim SummaryCurrentSale As Double = 0
        Dim SummaryOneMonth As Double = 0
        Dim SummaryTwoMonth As Double = 0
        Dim SummaryTotalTarget As Double = 0
        Dim SummaryTotalOneMonth As Double = 0
        Dim SummaryTotalTwoMonth As Double = 0
        Dim SummaryTotalCurrentMonth As Double = 0
        Dim SummaryTotalDayInCurrentMonth As Double = 0
        Dim totalDayInMonth As Integer = 0
        totalDay = 0
        totalDayInMonth = 0
        i = 0
        strCriteria = ""
        Dim DiffTargetSale As Double
        Dim ProductLevelOneMonth As Double
        Dim ProductLevelCurrentMonth As Double

        ' With no shops the method returns an empty list, without a total row.
        If dtShop.Rows.Count > 0 Then
            For i = 0 To dtShop.Rows.Count - 1
                Dim data As New SummarySaleReportRealTime_Data
                'Show shop
                data.ProductLevelID = dtShop.Rows(i)("ProductLevelID")
                data.ProductLevelCode = dtShop.Rows(i)("ProductLevelCode")
                data.ProductLevelName = dtShop.Rows(i)("ProductLevelCode") & " : " & dtShop.Rows(i)("ProductLevelName")

                '=========5 Day this month=============
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND SaleDay = " & Format(fiveDay, "dd") & " AND SaleMonth = " & Format(fiveDay, "MM") & " AND SaleYear = " & fiveDay.ToString("yyyy", myCultureInfo)
                ' Day, month and year are each compared as numbers. Format(fiveDay, "dd") gives a
                ' two-digit string such as 07, which the filter reads as 7, matching the DAY()
                ' value in DtDay. Matching all three parts keeps the lookup right when the
                ' five-day span crosses a month or year end.
                vrData = dtDay.Select(strCriteria)
                ' Only the first matching row is read, which is enough because DtDay holds one row
                ' per shop and date.
                If vrData.GetUpperBound(0) >= 0 Then
                    data.FiveDay = vrData(0)("TotalSale")
                    Summary5dayTotal += vrData(0)("TotalSale")
                    SummaryTotalCurrentMonth += vrData(0)("TotalSale")
                Else
                    data.FiveDay = 0
                End If

                '=========4 Day this month=============
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND SaleDay = " & Format(fourDay, "dd") & " AND SaleMonth = " & Format(fourDay, "MM") & " AND SaleYear = " & fourDay.ToString("yyyy", myCultureInfo)
                vrData = dtDay.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    data.FourDay = vrData(0)("TotalSale")
                    Summary4dayTotal += vrData(0)("TotalSale")
                    SummaryTotalCurrentMonth += vrData(0)("TotalSale")
                Else
                    data.FourDay = 0
                End If

                '=========3 Day this month=============
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND SaleDay = " & Format(threeDay, "dd") & " AND SaleMonth = " & Format(threeDay, "MM") & " AND SaleYear = " & threeDay.ToString("yyyy", myCultureInfo)
                vrData = dtDay.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    data.ThreeDay = vrData(0)("TotalSale")
                    Summary3dayTotal += vrData(0)("TotalSale")
                    SummaryTotalCurrentMonth += vrData(0)("TotalSale")
                Else
                    data.ThreeDay = 0
                End If

                '=========2 Day this month=============
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND SaleDay = " & Format(twoDay, "dd") & " AND SaleMonth = " & Format(twoDay, "MM") & " AND SaleYear = " & twoDay.ToString("yyyy", myCultureInfo)
                vrData = dtDay.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    data.TwoDay = vrData(0)("TotalSale")
                    Summary2dayTotal += vrData(0)("TotalSale")
                    SummaryTotalCurrentMonth += vrData(0)("TotalSale")
                Else
                    data.TwoDay = 0
                End If

                '=========1 Day this month=============
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND SaleDay = " & Format(oneDay, "dd") & " AND SaleMonth = " & Format(oneDay, "MM") & " AND SaleYear = " & oneDay.ToString("yyyy", myCultureInfo)
                vrData = dtDay.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    data.OneDay = vrData(0)("TotalSale")
                    Summary1dayTotal += vrData(0)("TotalSale")
                    SummaryTotalCurrentMonth += vrData(0)("TotalSale")
                Else
                    data.OneDay = 0
                End If

                '=========Current Day This Month=============
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND SaleDay = " & Format(currentDay, "dd") & " AND SaleMonth = " & Format(currentDay, "MM") & " AND SaleYear = " & currentDay.ToString("yyyy", myCultureInfo)
                ' Today's sales come from DtDay, so the CurrentDay column includes them, while the
                ' CurrentMonth column from DtMonth stops at yesterday.
                vrData = dtDay.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    data.CurrentDay = vrData(0)("TotalSale")
                    SummaryCurrentDayTotal += vrData(0)("TotalSale")
                    SummaryTotalCurrentMonth += vrData(0)("TotalSale")
                Else
                    data.CurrentDay = 0
                End If

                '=========Current Month=============
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND SaleMonth = " & Format(currentMonth, "MM")
                ' Only the month number is compared, which is unambiguous because DtMonth spans at
                ' most three consecutive months. CurrentMonth is the value later compared with the
                ' target.
                vrData = dtMonth.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    data.CurrentMonth = vrData(0)("TotalSale")
                    SummaryCurrentMonth += vrData(0)("TotalSale")
                    SummaryTotalDayInCurrentMonth += vrData(0)("TotalSale")
                    ProductLevelCurrentMonth = vrData(0)("TotalSale")
                Else
                    data.CurrentMonth = 0
                End If

                'Current Saleprice 
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString
                ' SummaryCurrentSaleMonth is overwritten for each shop, not summed, and is reset
                ' to 0 when the shop has no row. It therefore holds this shop's month-to-date
                ' sales, excluding today.
                vrData = dtCurrentSale.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    SummaryCurrentSaleMonth = vrData(0)("CurrentSaleMonth")
                    SummaryCurrentSale = vrData(0)("CurrentSaleMonth")
                Else
                    SummaryCurrentSaleMonth = 0
                End If

                'amount day
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString
                ' amountDay is likewise set per shop and reset to 0 when no row matches; it is the
                ' divisor of the estimate below.
                vrData = dtAmountDay.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    amountDay = vrData(0)("amount")
                    SummarySaleDay = vrData(0)("amount")
                Else
                    amountDay = 0
                End If

                ' The estimate is computed only when the shop has month-to-date sales, scaling
                ' them to the whole month by days. For example, 30,000 over 10 counted days in a
                ' 30-day month gives 30,000 * 30 / 10 = 90,000, shown as "90,000.00".
                If SummaryCurrentSaleMonth > 0 Then
                    ' DaysInMonth receives the year and month as strings that Visual Basic
                    ' converts to Integer; "02" becomes 2 and yields 28 or 29 days depending on
                    ' the year.
                    totalDayInMonth = Date.DaysInMonth(currentDay.ToString("yyyy", myCultureInfo), Format(currentMonth, "MM"))
                    data.AveragePerMonth = Format(SummaryCurrentSaleMonth * (totalDayInMonth) / amountDay, "##,##0.00")
                    ' The unformatted per-shop estimates are summed into SummaryEstimatePer1Month,
                    ' which becomes the total row's estimate.
                    SummaryEstimatePer1Month += SummaryCurrentSaleMonth * (totalDayInMonth) / amountDay
                    SummaryEstimatePer1MonthAll += SummaryCurrentSaleMonth * (totalDayInMonth) / amountDay
                Else
                    data.AveragePerMonth = 0
                End If

                '=========Month=============
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND SaleMonth = " & Format(oneMonth, "MM")
                ' The previous months are matched by month number alone. In the first month of a
                ' year, the previous month is 12 and two back is 11; both are found because
                ' DtMonth groups by year too and its window reaches into the prior year.
                vrData = dtMonth.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    data.OneMonth = vrData(0)("TotalSale")
                    SummaryOneMonth += vrData(0)("TotalSale")
                    SummaryTotalOneMonth += vrData(0)("TotalSale")
                    ProductLevelOneMonth = vrData(0)("TotalSale")
                Else
                    data.OneMonth = 0
                End If


                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND SaleMonth = " & Format(twoMonth, "MM")
                vrData = dtMonth.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    data.TwoMonth = vrData(0)("TotalSale")
                    SummaryTwoMonth += vrData(0)("TotalSale")
                    SummaryTotalTwoMonth += vrData(0)("TotalSale")
                Else
                    data.TwoMonth = 0
                End If

                '=========Target Month=============
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString
                vrData = dtTarget.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    ' The totals are summed from data.TargetSale, the value just stored in the
                    ' row.
                    data.TargetSale = vrData(0)("TotalTarget")
                    SummaryTargetSale += data.TargetSale
                    SummaryTotalTarget += data.TargetSale
                Else
                    data.TargetSale = 0
                End If


                '=========DiffTarget Month=============
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TotalTarget >0"
                ' Diff and percent are computed only when the target row has TotalTarget above
                ' zero, which keeps the percent from dividing by zero. A shop with no target or a
                ' zero target shows 0 for both.
                vrData = dtTarget.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    ' Diff is this month's sales through yesterday minus the target; for example,
                    ' 45,000 - 60,000 = -15,000.
                    DiffTargetSale = data.CurrentMonth - data.TargetSale
                    data.DiffTargetSale = DiffTargetSale
                Else
                    data.DiffTargetSale = 0
                End If

                '=========Precent Target Month=============
                strCriteria = "ProductLevelID = " & dtShop.Rows(i)("ProductLevelID").ToString & " AND TotalTarget >0"
                vrData = dtTarget.Select(strCriteria)
                If vrData.GetUpperBound(0) >= 0 Then
                    ' For example, sales of 45,000 against a 60,000 target give 75.
                    data.PercentPerMonth = (data.CurrentMonth / data.TargetSale) * 100
                Else
                    data.PercentPerMonth = 0
                End If

                lsData.Add(data)
            Next


            ' The total row has ProductLevelID 0 and an empty code, which set it apart from shop
            ' rows, and it is added after all shops.
            Dim SumSale As New SummarySaleReportRealTime_Data
            ''========All Summary==================


            SumSale.ProductLevelID = 0
            SumSale.ProductLevelCode = ""
            SumSale.ProductLevelName = "SumTotal :"
            SumSale.FiveDay = Summary5dayTotal
            SumSale.FourDay = Summary4dayTotal
            SumSale.ThreeDay = Summary3dayTotal
            SumSale.TwoDay = Summary2dayTotal
            SumSale.OneDay = Summary1dayTotal
            SumSale.CurrentDay = SummaryCurrentDayTotal
            SumSale.CurrentMonth = SummaryCurrentMonth
            ' The total estimate is the sum of the per-shop estimates, not one ratio over all
            ' shops, and it is left unformatted here, unlike the shop rows.
            SumSale.AveragePerMonth = SummaryEstimatePer1Month
            SumSale.OneMonth = SummaryOneMonth
            SumSale.TwoMonth = SummaryTwoMonth
            SumSale.TargetSale = SummaryTargetSale
            ' Unlike on shop rows, the total Diff is set even when SummaryTargetSale is 0; it then
            ' equals the plain month total.
            SumSale.DiffTargetSale = SummaryCurrentMonth - SummaryTargetSale
            ' SummaryTargetSale adds up targets only for shops that have a target row. Shops without
            ' one still add their sales to the month total but nothing to the target. The check keeps
            ' the overall percent from dividing by zero.
            If SummaryTargetSale > 0 Then
                SumSale.PercentPerMonth = (SummaryCurrentMonth / SummaryTargetSale) * 100
            Else
                SumSale.PercentPerMonth = 0
            End If
            lsData.Add(SumSale)

        End If


        Return lsData
    End Function
    ''' <summary>
    ''' Returns two tables. dtShop lists the shop rows: all of them, or only productlevelID when it
    ''' is above zero. dtTarget holds that year's targets for every non-deleted shop, with month and
    ''' year split out of TargetDate for TargetSale's filters.
    ''' </summary>
    Private Shared Function GetTargetSaleData(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal productlevelID As Integer, ByVal targetYear As Integer) As DataSet
        Dim strSQL As String = ""
        Dim dsreturn As New DataSet
        Dim dtShop As New DataTable
        Dim dtTarget As New DataTable


        strSQL = "Select ProductLevelID,ProductLevelCode,ProductLevelName From productlevel Where IsShop=1 And Deleted=0"
        ' Zero or a negative id leaves this filter off, so every shop is listed.
        If productlevelID > 0 Then
            strSQL = strSQL & " And productlevelID=" & productlevelID
        End If

        strSQL = strSQL & " Order By ProductLevelID"
        dtShop = objDB.List(strSQL, objCnn)
        dtShop.TableName = "dtShop"
        dsreturn.Tables.Add(dtShop)

        ' The target query does not filter on productlevelID; TargetSale narrows by shop in its
        ' own Select. Several rows for one shop and month are kept as separate rows.
        strSQL = "Select pl.ProductLevelID,pl.ProductLevelCode,pl.ProductLevelName,month(pt.TargetDate)as TargetMonth,year(pt.TargetDate)as TargetYear,pt.Target From productlevel pl ,producttargetshop pt" & " Where pl.productlevelid=pt.productlevelid And pl.isshop=1 And pl.deleted=0 And year(pt.targetdate)=" & targetYear & " Order By pl.productlevelID"
        dtTarget = objDB.List(strSQL, objCnn)
        dtTarget.TableName = "dtTarget"
        dsreturn.Tables.Add(dtTarget)

        Return dsreturn


    End Function

End Class
