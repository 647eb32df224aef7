Imports POSMySQL.POSControl
Imports System.Data
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Web.UI.Page
Imports System.Web.UI
Public Class ClsGenerateReport
    ''' <summary>
    ''' Sums redeemed amounts per shop, redeem date and product, counting only detail lines with
    ''' iscreatevouchercoupon = 0. A shopID of -1 drops the shop filter. startDate and endDate are
    ''' pasted into the SQL unchanged, so they must already be SQL literals, and both bounds are
    ''' inclusive.
    ''' </summary>
    Private Function RedeemProductSummaryData(ByVal objCnn As MySqlConnection, ByVal objDB As CDBUtil, ByVal shopID As Integer, ByVal startDate As String, ByVal endDate As String) As DataTable
        Dim StrSql As String = ""
        StrSql = "select pl.productlevelcode,pl.productlevelname, ot.redeemdate,p.productname, sum(amount) as totalamount from redeempointordertransaction ot, redeempointorderdetail od, productlevel pl, products p where pl.productlevelid=ot.shopid and ot.transactionid=od.transactionid and ot.computerid=od.computerid and p.productid = od.productid And od.iscreatevouchercoupon = 0"
        If shopID <> -1 Then
            StrSql &= " And pl.productlevelid=" & shopID
        End If
        StrSql &= " And ot.redeemdate >=" & startDate & " And ot.redeemdate <=" & endDate
        StrSql &= " group by pl.productlevelcode,pl.productlevelname, ot.redeemdate,p.productname order by pl.productlevelcode,pl.productlevelname, ot.redeemdate,p.productname "
        Return objDB.List(StrSql, objCnn)
    End Function
    ''' <summary>
    ''' Renders the rows of RedeemProductSummaryData as an HTML table, one line per shop, date and
    ''' product, followed by a SumTotal line. An empty result still gives the header and a SumTotal
    ''' of 0.
    ''' </summary>
    Public Function ReportRedeemProductSummary(ByVal objCnn As MySqlConnection, ByVal objDB As CDBUtil, ByVal StartDate As String, ByVal EndDate As String, ByVal ProductLevelID As Integer) As String
        Dim Html As String = ""
        Dim Dt As New DataTable
        Dim sum_total As Decimal = 0
        Dim i As Integer
        Dt = RedeemProductSummaryData(objCnn, objDB, ProductLevelID, StartDate, EndDate)
        Html &= "<table cellspacing=""0"" cellpadding=""4"" rules=""all"" border=""1"" id=""GridView1"" style=""background-color:White;border-color:#000666;border-width:1px;border-style:None;border-collapse:collapse;width:100%;"">"
        Html &= "<thead>"
        Html &= "<tr>" 'Table Column Header
        Html &= "<tr class=""smallTdHeader"" style=""color:White;background-color:#507093;font-weight:bold;"">"
        Html &= "<th scope=""col"">ShopName</th>"
        Html &= "<th scope=""col"">RedeemDate</th>"
        Html &= "<th scope=""col"">ProductName</th>"
        Html &= "<th scope=""col"">TotalAmount</th>"
        Html &= "</tr>"
        Html &= "</thead>"

        Html &= "<tbody>"
        For i = 0 To Dt.Rows.Count - 1
            Html &= "<tr class=""smalltext"" style=""background-color:White;"">"
            Html &= "<td>" & System.Web.HttpUtility.HtmlEncode(Dt.Rows(i)("productlevelcode") & ":" & Dt.Rows(i)("productlevelname")) & "</td>"
            ' Format follows the current culture, so month names depend on the server's language
            ' settings.
            Html &= "<td>" & Format(Dt.Rows(i)("redeemdate"), "dd MMMM yyyy") & "</td>"
            Html &= "<td>" & System.Web.HttpUtility.HtmlEncode(Dt.Rows(i)("productname")) & "</td>"
            ' "#,##0" rounds only what is shown. For example, two rows of 2.4 each display as 2,
            ' but the total line shows 5.
            Html &= "<td style=""text-align:right;"">" & Format(Dt.Rows(i)("totalamount"), "#,##0") & "</td>"
            Html &= "</tr>"
            ' The total adds the unrounded values. The column lookup ignores case, so
            ' "TotalAmount" finds totalamount.
            sum_total += Dt.Rows(i)("TotalAmount")
        Next
        Html &= "<tr class=""smalltext"" style=""background-color:#EBEBEB;"">"
        Html &= "<td style=""text-align:right;"" colspan=""3"">SumTotal :</td>"
        Html &= "<td style=""text-align:right;"">" & Format(sum_total, "#,##0") & "</td>"
        Html &= "</tr>"
        Html &= "</tbody>"
        Html &= "</table>"
        Return Html
    End Function
End Class
