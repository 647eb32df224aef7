Imports DbUtilsModule

''' <summary>
''' Report builders over the shop's record and order tables: bill-versus-receipt comparison, single
''' receipt detail, sales by staff, by bill and receipt, and by payment type. Every method runs on
''' the caller's CDBUtil and open MySqlConnection and returns DataTables of preformatted text for
''' web report pages. Link cells hold HTML anchors that open a detail window.
''' </summary>
Public Class ClsCompareReceipt

    ''' <summary>
    ''' Returns record rows for one FrontFunctionID and shop within an inclusive sale-date range.
    ''' The join to tableno is an inner join, so a record whose TableID has no tableno row is left
    ''' out and shows as missing in the comparison.
    ''' </summary>
    Private Function GetRecordOrderTransaction(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal StartDate As Date, ByVal EndDate As Date, ByVal FrontFunctionID As Integer, ByVal ShopID As Integer) As DataTable
        ' The two filter values are Integers, so they are concatenated as plain digits, and
        ' DbUtils.FormatDate turns each date into its SQL literal. ReceiptCompareBill calls this
        ' twice over the same range, once per FrontFunctionID, and then reads both results only
        ' through in-memory Select filters.
        Dim SQLstr As String
        ' Both SaleDate bounds are inclusive.
        SQLstr = "Select a.*, b.TableName From recordordertransaction a, tableno b Where a.TableID = b.TableID And FrontFunctionID=" & FrontFunctionID & " And ShopID=" & ShopID & " And SaleDate >=" & DbUtils.FormatDate(StartDate) & " And SaleDate <=" & DbUtils.FormatDate(EndDate)
        ' The table carries every recordordertransaction column plus TableName. ReceiptCompareBill
        ' reads TransactionID, ComputerID, ReceiptNumber, TableName, TotalProductAmount,
        ' TotalPayAmount, CurrentNoPrintBillDetail and RecordDateTime from it by name.
        Return objDB.List(SQLstr, objCnn)
    End Function

    ''' <summary>
    ''' Returns the same rows as GetRecordOrderTransaction for every FrontFunctionID at once, sorted
    ''' by TransactionID and then ComputerID.
    ''' </summary>
    Private Function ListRecordOrderTransaction(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal StartDate As Date, ByVal EndDate As Date, ByVal ShopID As Integer) As DataTable
        Dim SQLstr As String
        ' There is no FrontFunctionID condition, so every record kind of the shop in the range
        ' comes back in one table. ReceiptCompareBill2 therefore needs one query and then splits
        ' bills from receipts with DataTable.Select.
        SQLstr = "Select a.*, b.TableName From recordordertransaction a, tableno b Where a.TableID = b.TableID And ShopID=" & ShopID & " And SaleDate >=" & DbUtils.FormatDate(StartDate) & " And SaleDate <=" & DbUtils.FormatDate(EndDate) & " Order by a.TransactionID,a.ComputerID"

        ' The inner join to tableno means a record with no table row is missing here.
        ' ReceiptCompareBill2's driving query has no such join, so it can still list that record's
        ' transaction.
        Return objDB.List(SQLstr, objCnn)
    End Function

    ''' <summary>
    ''' Returns the detail lines of one transaction together with the parent record's
    ''' FrontFunctionID, CurrentNoPrintBillDetail and RecordID, which ListRecordOrderDetail filters
    ''' on. The left join to products keeps lines whose product row is missing, with null product
    ''' columns.
    ''' </summary>
    Private Function GetRecordOrderDetail(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer) As DataTable
        Dim SQLstr As String

        ' Lowercase aliases such as recordid and frontfunctionid are still found by the mixed-case
        ' names ListRecordOrderDetail uses (RecordId, FrontFunctionID, ProductID), because
        ' DataTable column lookup falls back to a case-insensitive match. Joining on recordid as
        ' well as the transaction keys pairs each line only with record rows of its own RecordID,
        ' not with every record row of the transaction.
        SQLstr = "Select t.recordid, t.transactionid,t.computerid,t.frontfunctionid,t.currentnoprintbilldetail," & _
                 "a.orderdetailid,a.amount,a.priceperunit,a.totalretailprice,a.totalprice, a.saleprice,a.hasservicecharge,a.vattype," & _
                 "a.memberdiscount,a.staffdiscount,a.voucherdiscount,a.coupondiscount, a.otherdiscount,a.pricediscount,a.npricediscount,a.pricepromoid,a.pricenpromoid," & _
                 "b.productid,b.productcode,b.productname,a.otherproductname " & _
                 "From recordordertransaction t inner join recordorderdetail a on t.transactionid=a.transactionid and t.computerid=a.computerid and t.recordid=a.RecordID left join products b on a.productid=b.productid Where a.transactionid=" & TransactionID & " And a.computerid=" & ComputerID

        Return objDB.List(SQLstr, objCnn)

    End Function

    ''' <summary>
    ''' Returns the record rows of one transaction with the staff who recorded them. The inner join
    ''' drops records whose recordstaffid has no Staffs row.
    ''' </summary>
    Private Function GetRecordOrderTransactionByTransactionID(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer) As DataTable
        ' ListRecordOrderDetail uses this result as DtHead and writes one output block per row, so
        ' each bill print and the receipt that pass the staff join become separate blocks. There
        ' is no ORDER BY, so block order follows the order the database returns.
        Return objDB.List("Select a.*,s.StaffCode,s.StaffFirstName,s.StaffLastName From recordordertransaction a, Staffs s Where a.recordstaffid=s.StaffID And a.transactionid=" & TransactionID & " And a.computerid=" & ComputerID, objCnn)
    End Function

    ''' <summary>
    ''' Returns the promotion lines of one transaction joined to their record row and price group.
    ''' SELECT * brings along the record columns that the filters in ListRecordOrderDetail use.
    ''' </summary>
    Private Function GetRecordPromotionByTransactionID(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer) As DataTable
        Dim SQLstr As String

        ' All three tables are joined with implicit inner joins in the WHERE clause, so a
        ' promotion line without a matching record row or price group is dropped. Matching the
        ' record on recordid gives each promotion line the FrontFunctionID and
        ' CurrentNoPrintBillDetail of its own record, which lets ListRecordOrderDetail place it
        ' under the right block.
        SQLstr = "Select * From recordordertransaction t, recordpromotiondetail a, promotionpricegroup b " & _
                 " Where t.recordid = a.recordid And t.transactionid = a.transactionid And t.computerid=a.computerid " & _
                 "And a.pricegroupid=b.pricegroupid  And  a.transactionid=" & TransactionID & " And a.computerid=" & ComputerID
        Return objDB.List(SQLstr, objCnn)
    End Function

    ''' <summary>
    ''' Returns the same rows as GetRecordOrderTransactionByTransactionID for the same keys.
    ''' </summary>
    Private Function GetReceiveBy(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer) As DataTable
        Dim SQLstr As String


        ' ListRecordOrderDetail keeps this table separately as DtReceiveBy. It filters the table
        ' with the same five-key expression it uses for item lines, then reads FrontFunctionID,
        ' StaffFirstName and StaffLastName from the first match.
        SQLstr = "Select a.*,s.StaffCode,s.StaffFirstName,s.StaffLastName  From recordordertransaction a, Staffs s " & _
                 "Where a.recordstaffid = s.StaffID And a.transactionid =" & TransactionID & " And a.computerid =" & ComputerID
        Return objDB.List(SQLstr, objCnn)
    End Function

    ''' <summary>
    ''' Compares, for one shop and date range, each transaction's last printed bill with its
    ''' receipt. Every cell is text, and the receipt and bill numbers are HTML links to the
    ''' comparison detail page. Returns DtData.
    ''' </summary>
    Public Function ReceiptCompareBill(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal ShopID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal Diff As Integer, ByRef DtData As DataTable) As DataTable
        ' DtBill and DtReceipt are loaded once for the whole range and searched in memory for each
        ' transaction, so the number of queries does not grow with the number of transactions.
        Dim DtBill As DataTable
        Dim DtReceipt As DataTable
        Dim DtResult As New DataTable
        Dim SQLstr As String
        Dim RowBill() As DataRow
        Dim dr As DataRow
        ' The four running figures are Doubles so the receipt-minus-bill differences can be taken
        ' directly. The loop resets all four at the start of each transaction, so no value carries
        ' into the next row.
        Dim BillAmount As Double
        Dim BillQty As Double
        Dim ReceiptAmount As Double
        Dim ReceiptQty As Double
        Dim ReceiptNumber As String
        Dim BillNumber As String
        ReceiptNumber = ""
        BillNumber = ""
        SQLstr = ""
        ' Rows with FrontFunctionID 4 are receipts and rows with FrontFunctionID 3 are printed
        ' bills, matching the labels ListRecordOrderDetail writes for the same codes.
        DtReceipt = GetRecordOrderTransaction(objDB, objCnn, startDate, endDate, 4, ShopID)

        ' Bill rows of every print are loaded here. The print that each transaction is compared
        ' against is chosen later through DtTran's Number.
        DtBill = GetRecordOrderTransaction(objDB, objCnn, startDate, endDate, 3, ShopID)

        ' DtResult is new, so Clear has no rows to remove. Every column added below is String,
        ' which is why each numeric value is stored as formatted text.
        DtResult.Clear()
        DtResult.Columns.Add("ReceiptNo", System.Type.GetType("System.String"))
        ' Columns are added to the caller's DtData as well as to DtResult. Columns.Add throws when
        ' a name already exists, so DtData must arrive without these columns.
        DtData.Columns.Add("ReceiptNo", System.Type.GetType("System.String"))
        ' DtResult and DtData get the same column names in the same order. The Diff=2 path below
        ' depends on this because it fills DtData by name from DtResult rows.
        DtResult.Columns.Add("ReceiptTableName", System.Type.GetType("System.String"))
        DtData.Columns.Add("ReceiptTableName", System.Type.GetType("System.String"))
        DtResult.Columns.Add("ReceiptQty", System.Type.GetType("System.String"))
        DtData.Columns.Add("ReceiptQty", System.Type.GetType("System.String"))
        DtResult.Columns.Add("ReceiptAmount", System.Type.GetType("System.String"))
        DtData.Columns.Add("ReceiptAmount", System.Type.GetType("System.String"))
        DtResult.Columns.Add("PrintAmount", System.Type.GetType("System.String"))
        DtData.Columns.Add("PrintAmount", System.Type.GetType("System.String"))
        DtResult.Columns.Add("BillNo", System.Type.GetType("System.String"))
        DtData.Columns.Add("BillNo", System.Type.GetType("System.String"))
        DtResult.Columns.Add("BillTableName", System.Type.GetType("System.String"))
        DtData.Columns.Add("BillTableName", System.Type.GetType("System.String"))
        DtResult.Columns.Add("BillQty", System.Type.GetType("System.String"))
        DtData.Columns.Add("BillQty", System.Type.GetType("System.String"))
        DtResult.Columns.Add("BillAmount", System.Type.GetType("System.String"))
        DtData.Columns.Add("BillAmount", System.Type.GetType("System.String"))
        DtResult.Columns.Add("BillTime", System.Type.GetType("System.String"))
        DtData.Columns.Add("BillTime", System.Type.GetType("System.String"))
        DtResult.Columns.Add("DiffQty", System.Type.GetType("System.String"))
        DtData.Columns.Add("DiffQty", System.Type.GetType("System.String"))
        DtResult.Columns.Add("DiffAmount", System.Type.GetType("System.String"))
        DtData.Columns.Add("DiffAmount", System.Type.GetType("System.String"))
        DtResult.Columns.Add("Diff", System.Type.GetType("System.String"))
        DtData.Columns.Add("Diff", System.Type.GetType("System.String"))
        ' DtTran drives the loop. Only transactions with at least one bill record (FrontFunctionID
        ' 3) in the range are listed, so a receipt that was never printed as a bill does not
        ' appear in this report.
        Dim DtTran As New DataTable

        ' Returns one row per transaction and computer that has a bill record of the shop in the
        ' range. Number is the highest print count, so each transaction is compared only against its
        ' last printed bill.
        SQLstr = "select transactionid,computerid, max(CurrentNoPrintBillDetail)as Number from recordordertransaction where frontfunctionid=3 And ShopID=" & ShopID & " And SaleDate >=" & DbUtils.FormatDate(startDate) & " And SaleDate <=" & DbUtils.FormatDate(endDate) & " group by transactionid,computerid"

        ' Number is the largest CurrentNoPrintBillDetail of the group, for example 3 when the bill
        ' was printed three times. It is matched exactly against DtBill further down.
        DtTran = objDB.List(SQLstr, objCnn)

        ReceiptQty = 0
        BillQty = 0
        ReceiptAmount = 0
        BillAmount = 0
        ' An empty DtTran skips the loop and falls through to the single placeholder row in the
        ' Else branch.
        If DtTran.Rows.Count > 0 Then


            For i As Integer = 0 To DtTran.Rows.Count - 1
                ReceiptAmount = 0
                ReceiptQty = 0
                BillAmount = 0
                BillQty = 0
                ' A new row is made for each transaction and always added at the end of the
                ' iteration, so DtResult gets exactly one row per DtTran row.
                dr = DtResult.NewRow
                ' TransactionID and ComputerID are numeric, so the DataTable expression needs no
                ' quoting around them.
                SQLstr = "TransactionID=" & DtTran.Rows(i)("TransactionID") & " And ComputerID=" & DtTran.Rows(i)("ComputerID")
                Dim DtRecord() As DataRow
                ' DtReceipt covers the same shop and SaleDate range. A receipt whose SaleDate
                ' falls outside the range is therefore not found here, and the transaction is
                ' shown as having no receipt.
                DtRecord = DtReceipt.Select(SQLstr)
                ' An empty Select result has GetUpperBound(0) = -1, so this tests for at least one
                ' match. Only the first match is used.
                If DtRecord.GetUpperBound(0) >= 0 Then
                    ' AndAlso stops before the string comparison when the value is DBNull, so the
                    ' empty-string test only ever sees a real value.
                    If Not IsDBNull(DtRecord(0)("ReceiptNumber")) AndAlso Not DtRecord(0)("ReceiptNumber") = "" Then

                        ' The link text is the receipt number itself, and the popup opens the
                        ' comparison detail page for this TransactionID and ComputerID. Unlike
                        ' ReceiptCompareBill2, no ShopID or date range is passed.
                        ReceiptNumber = "<a href=""JavaScript: newWindow = window.open( '../Reports/Reportcompare_Viewdetail.aspx?TransactionID=" & DtRecord(0)("TransactionID") & "&ComputerID=" & DtRecord(0)("ComputerID") & "', '', 'width=900,height=700,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">" & DtRecord(0)("ReceiptNumber") & "</a>"

                    Else
                        ' When there is no receipt number, the label becomes
                        ' "N/A-TransactionID/ComputerID", for example "N/A-15/2", and is then
                        ' wrapped in the same detail link.
                        ReceiptNumber = "N/A" & "-" & DtRecord(0)("TransactionID") & "/" & DtRecord(0)("ComputerID")
                        ReceiptNumber = "<a href=""JavaScript: newWindow = window.open( '../Reports/Reportcompare_Viewdetail.aspx?TransactionID=" & DtRecord(0)("TransactionID") & "&ComputerID=" & DtRecord(0)("ComputerID") & "', '', 'width=900,height=700,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">" & ReceiptNumber & "</a>"


                    End If
                    dr("ReceiptNo") = ReceiptNumber
                    dr("ReceiptTableName") = DtRecord(0)("TableName")
                    ' #,##0 rounds to a whole number with the current culture's group separator,
                    ' so 1234.6 shows as 1,235. The unformatted value is kept in ReceiptQty for
                    ' the difference.
                    dr("ReceiptQty") = Format(DtRecord(0)("TotalProductAmount"), "#,##0")
                    dr("ReceiptAmount") = Format(DtRecord(0)("TotalPayAmount"), "#,##0.00")
                    ' The raw values, not the formatted text, feed the difference, so display
                    ' rounding never changes DiffQty or DiffAmount.
                    ReceiptQty = DtRecord(0)("TotalProductAmount")
                    ReceiptAmount = DtRecord(0)("TotalPayAmount")
                Else
                    ' The transaction has a bill but no receipt row. The receipt cells stay empty
                    ' and the receipt totals count as 0, so any bill with a positive quantity or
                    ' amount is flagged.
                    ReceiptNumber = "N/A" & "-" & DtTran.Rows(i)("TransactionID") & "/" & DtTran.Rows(i)("ComputerID")
                    ' Even without a receipt, the link still opens the detail page for the
                    ' transaction, so the bill side can be inspected from this row.
                    ReceiptNumber = "<a href=""JavaScript: newWindow = window.open( '../Reports/Reportcompare_Viewdetail.aspx?TransactionID=" & DtTran.Rows(i)("TransactionID") & "&ComputerID=" & DtTran.Rows(i)("ComputerID") & "', '', 'width=900,height=700,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">" & ReceiptNumber & "</a>"
                    dr("ReceiptNo") = ReceiptNumber

                    dr("ReceiptTableName") = ""
                    dr("ReceiptQty") = ""
                    dr("ReceiptAmount") = ""
                    ReceiptQty = 0
                    ReceiptAmount = 0
                End If

                ' Matching CurrentNoPrintBillDetail to Number picks the last print of the bill out
                ' of DtBill.
                SQLstr = "TransactionID=" & DtTran.Rows(i)("TransactionID") & " And ComputerID=" & DtTran.Rows(i)("ComputerID") & " And CurrentNoPrintBillDetail=" & DtTran.Rows(i)("Number")
                ' CurrentNoPrintBillDetail is compared numerically with Number, so only the last
                ' print's row matches. If several rows share that print number, only the first is
                ' used.
                RowBill = DtBill.Select(SQLstr)
                If RowBill.GetUpperBound(0) >= 0 Then
                    ' The bill cell follows the same rule as the receipt cell. A non-empty
                    ' ReceiptNumber becomes the link text; otherwise an
                    ' N/A-TransactionID/ComputerID label is linked instead.
                    If Not IsDBNull(RowBill(0)("ReceiptNumber")) AndAlso Not RowBill(0)("ReceiptNumber") = "" Then
                        BillNumber = "<a href=""JavaScript: newWindow = window.open( '../Reports/Reportcompare_Viewdetail.aspx?TransactionID=" & RowBill(0)("TransactionID") & "&ComputerID=" & RowBill(0)("ComputerID") & "', '', 'width=900,height=700,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">" & RowBill(0)("ReceiptNumber") & "</a>"
                    Else
                        BillNumber = "N/A" & "-" & RowBill(0)("TransactionID") & "/" & RowBill(0)("ComputerID")
                        BillNumber = "<a href=""JavaScript: newWindow = window.open( '../Reports/Reportcompare_Viewdetail.aspx?TransactionID=" & RowBill(0)("TransactionID") & "&ComputerID=" & RowBill(0)("ComputerID") & "', '', 'width=900,height=700,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">" & BillNumber & "</a>"


                    End If
                    ' PrintAmount takes the raw print count, and the String column stores its
                    ' text, for example "3" for the third print. Unlike the other numbers, it is
                    ' not formatted.
                    dr("PrintAmount") = RowBill(0)("CurrentNoPrintBillDetail")
                    dr("BillNo") = BillNumber
                    dr("BillTableName") = RowBill(0)("TableName")
                    dr("BillQty") = Format(RowBill(0)("TotalProductAmount"), "#,##0")
                    dr("BillAmount") = Format(RowBill(0)("TotalPayAmount"), "#,##0.00")
                    ' The custom format "yyy" prints at least three year digits, so four-digit
                    ' years appear in full.
                    dr("BillTime") = Format(RowBill(0)("RecordDateTime"), "dd/MM/yyy HH:mm:ss")
                    BillQty = RowBill(0)("TotalProductAmount")
                    BillAmount = RowBill(0)("TotalPayAmount")
                Else
                    ' This branch means no DtBill row carries the Number print, for example when
                    ' that record was dropped by the inner join to tableno in
                    ' GetRecordOrderTransaction. DtTran's query has no such join. The bill totals
                    ' then count as 0.
                    BillNumber = "N/A" & "-" & DtTran.Rows(i)("TransactionID") & "/" & DtTran.Rows(i)("ComputerID")
                    BillNumber = "<a href=""JavaScript: newWindow = window.open( '../Reports/Reportcompare_Viewdetail.aspx?TransactionID=" & DtTran.Rows(i)("TransactionID") & "&ComputerID=" & DtTran.Rows(i)("ComputerID") & "', '', 'width=900,height=700,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">" & BillNumber & "</a>"
                    dr("PrintAmount") = ""
                    dr("BillNo") = BillNumber
                    dr("BillTableName") = ""
                    dr("BillQty") = ""
                    dr("BillAmount") = ""
                    dr("BillTime") = ""
                    BillAmount = 0
                    BillQty = 0
                End If
                ' Diff is 1 when the receipt is below the bill in quantity or in amount. For
                ' example, a receipt of 950.00 against a bill of 1,000.00 gives DiffAmount -50.00
                ' and Diff 1. A receipt above the bill gives 0.
                dr("DiffQty") = Format(ReceiptQty - BillQty, "#,##0")
                dr("DiffAmount") = Format(ReceiptAmount - BillAmount, "#,##0.00")
                ' A receipt equal to the bill gives DiffQty "0", DiffAmount "0.00" and Diff "0". A
                ' shortfall in either quantity or amount alone is enough to flag the row.
                If (ReceiptQty - BillQty) < 0 Or (ReceiptAmount - BillAmount) < 0 Then
                    dr("Diff") = "1"
                Else
                    dr("Diff") = "0"
                End If
                ' Row order follows DtTran, whose grouping query has no ORDER BY.
                DtResult.Rows.Add(dr)

            Next

        Else

            ' There are no bills in the range. One blank row with Diff "1" is added, so it
            ' survives the Diff=2 filter and the caller always receives at least one row.
            dr = DtResult.NewRow
            dr("ReceiptNo") = ""
            dr("ReceiptTableName") = ""
            dr("ReceiptQty") = ""
            dr("ReceiptAmount") = ""
            dr("PrintAmount") = ""
            BillNumber = ""
            dr("BillNo") = BillNumber
            dr("BillTableName") = ""
            dr("BillQty") = ""
            dr("BillAmount") = ""
            dr("BillTime") = ""
            dr("DiffQty") = ""
            dr("DiffAmount") = ""
            dr("Diff") = "1"
            DtResult.Rows.Add(dr)

        End If

        ' With Diff=1 the caller's variable is replaced by a full copy of DtResult. With Diff=2
        ' only the flagged rows are appended to DtData. Any other value leaves DtData with its
        ' columns and no rows.
        If Diff = 1 Then

            ' Copy takes both columns and rows, so the columns added to the incoming DtData above
            ' play no part on this path. The caller's variable ends up on a new table with the
            ' same thirteen columns.
            DtData = DtResult.Copy
        ElseIf Diff = 2 Then
            SQLstr = "Diff=1"
            ' RowBill is reused here to hold the flagged rows of DtResult.
            RowBill = DtResult.Select(SQLstr)
            If RowBill.GetUpperBound(0) >= 0 Then
                For i As Integer = 0 To RowBill.Length - 1
                    ' Rows are appended by column name. DtData is never cleared, so any rows it
                    ' already held stay ahead of the flagged ones.
                    dr = DtData.NewRow
                    dr("ReceiptNo") = RowBill(i)("ReceiptNo")
                    dr("ReceiptTableName") = RowBill(i)("ReceiptTableName")
                    dr("ReceiptQty") = RowBill(i)("ReceiptQty")
                    dr("ReceiptAmount") = RowBill(i)("ReceiptAmount")
                    dr("PrintAmount") = RowBill(i)("PrintAmount")
                    dr("BillNo") = RowBill(i)("BillNo")
                    dr("BillTableName") = RowBill(i)("BillTableName")
                    dr("BillQty") = RowBill(i)("BillQty")
                    dr("BillAmount") = RowBill(i)("BillAmount")
                    dr("BillTime") = RowBill(i)("BillTime")
                    dr("DiffQty") = RowBill(i)("DiffQty")
                    dr("DiffAmount") = RowBill(i)("DiffAmount")
                    dr("Diff") = RowBill(i)("Diff")
                    DtData.Rows.Add(dr)
                Next

            End If
        End If
        ' On every path, the returned table is the same object the ByRef DtData now refers to.
        Return DtData
    End Function

    ''' <summary>
    ''' Returns the payment types of the receipt record (FrontFunctionID 4) of one transaction, one
    ''' row per pay type with the amounts of its pay lines added up. The result is empty when the
    ''' transaction has no receipt record or no pay lines.
    ''' </summary>
    Public Function ListPaymentType(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer) As DataTable
        Dim SQLstr As String = ""

        ' PayDetail is joined to the receipt record only on TransactionID and ComputerID, so every
        ' pay line of the transaction is summed under its pay type. For example, pay lines Cash
        ' 300.00, Cash 200.00 and Card 100.00 give two rows: Cash 500.00 and Card 100.00. If the
        ' transaction had more than one FrontFunctionID 4 record, each pay line would be counted
        ' once per record.
        SQLstr = "SELECT rt.TransactionID,rt.ComputerID,pt.TypeID,pt.PayType,SUM(pd.Amount) AS Amount FROM Recordordertransaction rt " & _
                 "INNER JOIN PayDetail pd ON rt.TransactionID=pd.TransactionID AND rt.ComputerID=pd.ComputerID " & _
                 "INNER JOIN PayType pt ON pd.PayTypeID=pt.TypeID " & _
                 "WHERE rt.TransactionID=" & TransactionID & " AND rt.ComputerID=" & ComputerID & " AND rt.FrontFunctionID=4 " & _
                 "GROUP BY rt.TransactionID,rt.ComputerID,pt.TypeID,pt.PayType"

        ' There is no ORDER BY, so the order in which the callers join pay types into text follows
        ' the database's row order.
        Return objDB.List(SQLstr, objCnn)
    End Function

    ''' <summary>
    ''' Builds one row per printed bill for each transaction of the shop and range. Receipt columns
    ''' and payment types appear on the first row of each receipt group. Line gives alternating
    ''' bands, and Diff flags prints that exceed the receipt. DsResult receives the full table and
    ''' the flagged table.
    ''' </summary>
    Public Function ReceiptCompareBill2(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                        ByVal ShopID As Integer, ByVal startDate As Date, ByVal endDate As Date, _
                                        ByVal Diff As Integer, ByRef DsResult As DataSet) As DataSet

        ' DtResult receives every print row. DtResultData receives only rows whose Diff is 1,
        ' filled in a second pass after the main loop.
        Dim DtResult As New DataTable
        Dim DtResultData As New DataTable
        Dim drResultHeader As DataRow
        Dim drResultData As DataRow
        Dim DtBills As DataTable
        Dim DtRecord As DataTable
        Dim DtPayment As DataTable

        Dim RowBill() As DataRow
        Dim RowReceipt() As DataRow
        Dim RowResult() As DataRow

        Dim ReceiptNumber As String
        Dim ReceiptQty, ReceiptAmount, BillQty, BillAmount As Double
        ' CheckDupLine holds the band of the current receipt group (0 or 1), and vReceiptNoSh
        ' holds the key of the last receipt group. Both carry over from one transaction to the
        ' next and into the second pass.
        Dim CheckDupLine As Integer
        Dim rowIndex As Integer
        Dim Year1 As Integer
        Dim Month1 As Integer
        Dim Day1 As Integer
        Dim Year2 As Integer
        Dim Month2 As Integer
        Dim Day2 As Integer
        Dim vLocation As String
        Dim vReceiptNoSh As String
        Dim vBillNumber As String
        Dim vLocationBill As String
        Dim vBillNoDisplay As String
        Dim strSQL As String

        Dim strReceiptLink As String = ""
        ReceiptNumber = ""
        Dim strExpression As String = ""

        ' DtBills holds bill and receipt rows together for the shop and range. FrontFunctionID
        ' separates them in the Select filters below.
        DtBills = ListRecordOrderTransaction(objDB, objCnn, startDate, endDate, ShopID)

        strSQL = ""
        ' One row per transaction and computer, ordered by receipt number, drives the report. This
        ' order fixes the output order and therefore the banding.
        strSQL = "Select TransactionID,ComputerID From recordordertransaction where ShopID=" & ShopID & " And SaleDate >=" & DbUtils.FormatDate(startDate) & " And SaleDate <=" & DbUtils.FormatDate(endDate) & _
                " Group By TransactionID,ComputerID Order by ReceiptNumber"
        ' This query has no join to tableno, so it can list a transaction whose rows were dropped
        ' from DtBills by that join. Such a transaction finds no bill rows and adds nothing.
        DtRecord = objDB.List(strSQL, objCnn)

        DtResult.Clear()
        DtResult.Columns.Add("ReceiptNo", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("ReceiptNo", System.Type.GetType("System.String"))
        DtResult.Columns.Add("ReceiptTableName", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("ReceiptTableName", System.Type.GetType("System.String"))
        DtResult.Columns.Add("ReceiptQty", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("ReceiptQty", System.Type.GetType("System.String"))
        DtResult.Columns.Add("ReceiptAmount", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("ReceiptAmount", System.Type.GetType("System.String"))
        DtResult.Columns.Add("PrintAmount", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("PrintAmount", System.Type.GetType("System.String"))
        DtResult.Columns.Add("PaymentType", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("PaymentType", System.Type.GetType("System.String"))
        DtResult.Columns.Add("BillNo", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("BillNo", System.Type.GetType("System.String"))
        DtResult.Columns.Add("BillTableName", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("BillTableName", System.Type.GetType("System.String"))
        DtResult.Columns.Add("BillQty", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("BillQty", System.Type.GetType("System.String"))
        DtResult.Columns.Add("BillAmount", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("BillAmount", System.Type.GetType("System.String"))
        DtResult.Columns.Add("BillTime", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("BillTime", System.Type.GetType("System.String"))
        DtResult.Columns.Add("DiffQty", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("DiffQty", System.Type.GetType("System.String"))
        DtResult.Columns.Add("DiffAmount", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("DiffAmount", System.Type.GetType("System.String"))
        DtResult.Columns.Add("Diff", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("Diff", System.Type.GetType("System.String"))
        ' Line is the one column ReceiptCompareBill does not have. It holds the band value, "0" or
        ' "1", of each row.
        DtResult.Columns.Add("Line", System.Type.GetType("System.String"))
        DtResultData.Columns.Add("Line", System.Type.GetType("System.String"))

        ' The dates are split into year, month and day once, because both link builders pass them
        ' as six separate query parameters. Any time of day is dropped.
        Year1 = startDate.Year
        Month1 = startDate.Month
        Day1 = startDate.Day
        Year2 = endDate.Year
        Month2 = endDate.Month
        Day2 = endDate.Day

        vLocation = ""
        vReceiptNoSh = ""

        ReceiptQty = 0
        BillQty = 0
        ReceiptAmount = 0
        BillAmount = 0
        CheckDupLine = 0
        rowIndex = 0

        ' With no transactions, the loop is skipped and both tables are returned with columns
        ' only. Unlike ReceiptCompareBill, no placeholder row is added.
        If DtRecord.Rows.Count > 0 Then

            For i As Integer = 0 To DtRecord.Rows.Count - 1
                ' Reset per transaction, so a Diff flag never carries into the next transaction.
                rowIndex = 0
                ' Both filters run against the same in-memory DtBills. RowBill gets this
                ' transaction's bill prints and RowReceipt its receipt records.
                strExpression = "TransactionID=" & DtRecord.Rows(i)("TransactionID") & " And ComputerID=" & DtRecord.Rows(i)("ComputerID") & " And FrontFunctionID=3"
                RowBill = DtBills.Select(strExpression)
                strExpression = "TransactionID=" & DtRecord.Rows(i)("TransactionID") & " And ComputerID=" & DtRecord.Rows(i)("ComputerID") & " And FrontFunctionID=4"
                RowReceipt = DtBills.Select(strExpression)
                ' ListPaymentType is queried for each transaction before the code knows whether
                ' that transaction has any bill rows.
                DtPayment = ListPaymentType(objDB, objCnn, DtRecord.Rows(i)("TransactionID"), DtRecord.Rows(i)("ComputerID"))

                ' A transaction without any bill row (FrontFunctionID 3) adds nothing to either
                ' result table, even when it has a receipt.
                If RowBill.GetUpperBound(0) >= 0 Then
                    ' One output row is written per bill print, in the order the prints come from
                    ' DtBills.
                    For rowBillIndex As Integer = 0 To RowBill.Length - 1
                        ReceiptAmount = 0
                        ReceiptQty = 0
                        BillAmount = 0
                        BillQty = 0
                        drResultHeader = DtResult.NewRow

                        '>>> Check Receipt Data 
                        If RowReceipt.GetUpperBound(0) >= 0 Then

                            ' A null receipt number falls back to TransactionID/ComputerID as the
                            ' group key, so receipts without a number still start their own group.
                            If IsDBNull(RowReceipt(0)("ReceiptNumber")) Then
                                ' For example, an unnumbered receipt on transaction 15 from
                                ' computer 2 gets the key "15/2".
                                vLocation = RowReceipt(0)("TransactionID") & "/" & RowReceipt(0)("ComputerID")
                            Else
                                vLocation = RowReceipt(0)("ReceiptNumber")
                            End If

                            ' vReceiptNoSh survives from one transaction to the next. Receipt
                            ' cells, payment types and a new Line band appear only when the
                            ' receipt key changes. The second and later prints of a receipt show
                            ' blank receipt cells under the first print.
                            If vReceiptNoSh <> vLocation Then
                                ' The link passes ShopID and the split start and end dates so the
                                ' detail page can open with the same range.
                                strReceiptLink = "<a href=""JavaScript: newWindow = window.open( '../Reports/Reportcompare_Viewdetail.aspx?ShopID=" & ShopID & "&TransactionID=" & RowReceipt(0)("TransactionID") & "&ComputerID=" & RowReceipt(0)("ComputerID") & _
                                           "&fromYear=" & Year1 & "&fromMonth=" & Month1 & "&fromDay=" & Day1 & "&ToYear=" & Year2 & "&ToMonth=" & Month2 & "&ToDay=" & Day2 & _
                                           "', '', 'width=900,height=700,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">" & RowReceipt(0)("ReceiptNumber") & "</a>"
                                ' The link text is RowReceipt(0)'s ReceiptNumber as stored, even
                                ' when vLocation fell back to the TransactionID/ComputerID key.
                                drResultHeader("ReceiptNo") = strReceiptLink
                                drResultHeader("ReceiptTableName") = RowReceipt(0)("TableName")
                                drResultHeader("ReceiptQty") = Format(RowReceipt(0)("TotalProductAmount"), "#,##0")
                                drResultHeader("ReceiptAmount") = Format(RowReceipt(0)("TotalPayAmount"), "#,##0.00")

                                ' CheckDupLine flips once per receipt group, and every row that
                                ' continues the group reuses the same band. For example, group A
                                ' gets Line "0","0", group B gets "1","1", and group C returns to
                                ' "0". Line therefore marks alternate groups, not alternate rows.
                                If CheckDupLine = 0 Then
                                    drResultHeader("Line") = "0"
                                    CheckDupLine = 1
                                ElseIf CheckDupLine = 1 Then
                                    drResultHeader("Line") = "1"
                                    CheckDupLine = 0
                                End If

                                '>>> Display Payment Type 
                                If DtPayment.Rows.Count > 0 Then
                                    ' Pay type names are joined with commas and no spaces, for
                                    ' example "Cash,Card". This report shows no amounts.
                                    Dim vPayment As String = ""
                                    For ip As Integer = 0 To DtPayment.Rows.Count - 1
                                        If vPayment = "" Then
                                            vPayment = DtPayment.Rows(ip)("PayType")
                                        Else
                                            vPayment += "," & DtPayment.Rows(ip)("PayType")
                                        End If
                                        ' PaymentType is rewritten on every pass, so after the
                                        ' loop it holds the full list.
                                        drResultHeader("PaymentType") = vPayment
                                    Next
                                Else
                                    drResultHeader("PaymentType") = ""
                                End If

                                ' Storing the key here sends the next print of the same receipt
                                ' into the Else branch below.
                                vReceiptNoSh = vLocation
                            Else
                                drResultHeader("ReceiptNo") = ""
                                drResultHeader("ReceiptTableName") = ""
                                drResultHeader("ReceiptQty") = ""
                                drResultHeader("ReceiptAmount") = ""
                                ' This row continues the current group, so it keeps the band the
                                ' group's first row set and leaves CheckDupLine unchanged.
                                If CheckDupLine = 0 Then
                                    drResultHeader("Line") = "1"
                                    CheckDupLine = 0
                                ElseIf CheckDupLine = 1 Then
                                    drResultHeader("Line") = "0"
                                    CheckDupLine = 1
                                End If
                                drResultHeader("PaymentType") = ""
                            End If
                            ' Receipt totals are loaded for every print row, even where the
                            ' receipt cells stay blank, so each print is measured against the same
                            ' receipt.
                            ReceiptQty = RowReceipt(0)("TotalProductAmount")
                            ReceiptAmount = RowReceipt(0)("TotalPayAmount")
                        Else
                            ' There is no receipt row, so the receipt totals stay 0 and any
                            ' positive bill makes the row short.
                            drResultHeader("ReceiptNo") = "No Receipt."
                            drResultHeader("ReceiptTableName") = ""
                            drResultHeader("ReceiptQty") = ""
                            drResultHeader("ReceiptAmount") = ""
                            ' Each print row of a transaction without a receipt flips the band, so
                            ' several such prints alternate "0","1","0" row by row instead of
                            ' sharing one band. vReceiptNoSh is left unchanged here.
                            If CheckDupLine = 0 Then
                                drResultHeader("Line") = "0"
                                CheckDupLine = 1
                            ElseIf CheckDupLine = 1 Then
                                drResultHeader("Line") = "1"
                                CheckDupLine = 0
                            End If
                            drResultHeader("PaymentType") = ""
                        End If
                        '<<< End Check Receipt Data 

                        '>>> Check Bill Data 
                        vBillNumber = ""
                        ' A null bill ReceiptNumber becomes an empty string, which is what selects
                        ' the linked TransactionID/ComputerID label below.
                        If IsDBNull(RowBill(rowBillIndex)("ReceiptNumber")) Then
                            vBillNumber = ""
                        Else
                            vBillNumber = RowBill(rowBillIndex)("ReceiptNumber")
                        End If

                        ' The bill cell is a link only when the bill has no receipt number, in
                        ' which case its text is TransactionID/ComputerID. A numbered bill shows
                        ' as plain text, which is the reverse of the receipt cell.
                        If vBillNumber <> "" Then
                            vLocationBill = RowBill(rowBillIndex)("ReceiptNumber")
                        Else
                            vBillNoDisplay = RowBill(rowBillIndex)("TransactionID") & "/" & RowBill(rowBillIndex)("ComputerID")
                            ' This link carries the same ShopID and split date range as the
                            ' receipt link.
                            vLocationBill = "<a href=""JavaScript: newWindow = window.open( '../Reports/Reportcompare_Viewdetail.aspx?ShopID=" & ShopID & "&TransactionID=" & RowBill(rowBillIndex)("TransactionID") & "&ComputerID=" & RowBill(rowBillIndex)("ComputerID") & _
                                "&fromYear=" & Year1 & "&fromMonth=" & Month1 & "&fromDay=" & Day1 & "&ToYear=" & Year2 & "&ToMonth=" & Month2 & "&ToDay=" & Day2 & _
                                "', '', 'width=900,height=700,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">" & vBillNoDisplay & "</a>"
                        End If
                        ' PrintAmount shows this print's own CurrentNoPrintBillDetail, so a bill
                        ' printed three times yields rows numbered 1, 2 and 3 under one receipt.
                        drResultHeader("PrintAmount") = RowBill(rowBillIndex)("CurrentNoPrintBillDetail")
                        drResultHeader("BillNo") = vLocationBill
                        drResultHeader("BillTableName") = RowBill(rowBillIndex)("TableName")
                        drResultHeader("BillQty") = Format(RowBill(rowBillIndex)("TotalProductAmount"), "#,##0")
                        drResultHeader("BillAmount") = Format(RowBill(rowBillIndex)("TotalPayAmount"), "#,##0.00")
                        drResultHeader("BillTime") = Format(RowBill(rowBillIndex)("RecordDateTime"), "dd/MM/yyy HH:mm:ss")

                        ' Unlike ReceiptCompareBill, every print is measured against the receipt,
                        ' not only the last one.
                        BillQty = RowBill(rowBillIndex)("TotalProductAmount")
                        BillAmount = RowBill(rowBillIndex)("TotalPayAmount")
                        '<<< End Check Bill Data
                        drResultHeader("DiffQty") = Format(ReceiptQty - BillQty, "#,##0")
                        ' For example, a receipt of 1,000.00 against a print of 1,050.00 gives
                        ' DiffAmount -50.00 and sets rowIndex to 1.
                        drResultHeader("DiffAmount") = Format(ReceiptAmount - BillAmount, "#,##0.00")

                        If (ReceiptQty - BillQty) < 0 Or (ReceiptAmount - BillAmount) < 0 Then
                            rowIndex = 1
                        End If

                        ' rowIndex is reset only once per transaction, not once per print. When
                        ' one print of a transaction comes out short of the receipt, that print
                        ' and every later print of the same transaction carry Diff=1. Earlier
                        ' prints keep 0.
                        drResultHeader("Diff") = rowIndex
                        ' rowIndex is an Integer stored in a String column, so Diff holds "0" or
                        ' "1", the text the "Diff=1" filter below picks up.
                        DtResult.Rows.Add(drResultHeader)
                    Next
                End If
            Next
        End If

        ' Only flagged prints are copied to the second table, in the same order as the first.
        strExpression = "Diff=1"
        ' RowResult keeps DtResult's row order, so flagged rows appear in the same sequence as in
        ' the full table.
        RowResult = DtResult.Select(strExpression)
        If RowResult.GetUpperBound(0) >= 0 Then
            For i As Integer = 0 To RowResult.Length - 1
                drResultData = DtResultData.NewRow
                drResultData("ReceiptNo") = RowResult(i)("ReceiptNo")
                drResultData("ReceiptTableName") = RowResult(i)("ReceiptTableName")
                drResultData("ReceiptQty") = RowResult(i)("ReceiptQty")
                drResultData("ReceiptAmount") = RowResult(i)("ReceiptAmount")
                drResultData("PrintAmount") = RowResult(i)("PrintAmount")
                drResultData("PaymentType") = RowResult(i)("PaymentType")
                drResultData("BillNo") = RowResult(i)("BillNo")
                drResultData("BillTableName") = RowResult(i)("BillTableName")
                drResultData("BillQty") = RowResult(i)("BillQty")
                drResultData("BillAmount") = RowResult(i)("BillAmount")
                drResultData("BillTime") = RowResult(i)("BillTime")
                drResultData("DiffQty") = RowResult(i)("DiffQty")
                drResultData("DiffAmount") = RowResult(i)("DiffAmount")
                drResultData("Diff") = RowResult(i)("Diff")

                ' The second pass bands rows by BillNo. CheckDupLine and vReceiptNoSh are not
                ' reset, so the first band here starts from the state the first loop left.
                vLocation = RowResult(i)("BillNo")
                ' BillNo holds either a plain bill number or a full HTML link. Two consecutive
                ' flagged rows therefore share a band only when this text is identical, such as
                ' prints carrying the same bill number.
                If vReceiptNoSh <> vLocation Then
                    If CheckDupLine = 0 Then
                        drResultData("Line") = "0"
                        CheckDupLine = 1
                    ElseIf CheckDupLine = 1 Then
                        drResultData("Line") = "1"
                        CheckDupLine = 0
                    End If
                    vReceiptNoSh = vLocation
                Else
                    If CheckDupLine = 0 Then
                        drResultData("Line") = "1"
                        CheckDupLine = 0
                    ElseIf CheckDupLine = 1 Then
                        drResultData("Line") = "0"
                        CheckDupLine = 1
                    End If
                End If

                DtResultData.Rows.Add(drResultData)
            Next
        End If
        ' Both tables are appended to the caller's DataSet, so their positions depend on the
        ' DataSet arriving empty. The first table holds every print row; the second holds only
        ' rows with Diff=1. Neither table is named, so the DataSet gives them default names.
        DsResult.Tables.Add(DtResult)
        ' DtResultData is added even when it has no rows, so an empty incoming DataSet always ends
        ' with the full table at index 0 and the flagged table at index 1.
        DsResult.Tables.Add(DtResultData)
        Return DsResult
    End Function

    ''' <summary>
    ''' Builds the printable detail of one transaction. Each record row (every bill print and the
    ''' receipt) gets a title, a number line, item lines, a summary, charges, promotions, staff
    ''' lines and a separator. All cells are text. On non-item rows ProductName holds a kind code:
    ''' "1" text line, "2" summary, "3" charge or total, "4" separator, "5" promotion.
    ''' </summary>
    Public Function ListRecordOrderDetail(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer, ByVal ShopID As Integer, ByRef dtResult As DataTable) As DataTable
        Dim DtTemp As DataTable
        Dim DtHead As DataTable
        Dim DtPromotion As DataTable
        Dim DtReceiveBy As DataTable
        Dim DtCheckVat As DataTable

        Dim strExpression As String = ""
        Dim RowReceipt() As DataRow
        Dim drReceipt As DataRow

        ' Clear removes rows only. The columns added below must not already exist, or Columns.Add
        ' throws.
        dtResult.Clear()
        dtResult.Columns.Add("ProductCode", System.Type.GetType("System.String"))
        dtResult.Columns.Add("ProductName", System.Type.GetType("System.String"))
        dtResult.Columns.Add("UnitPrice", System.Type.GetType("System.String"))
        dtResult.Columns.Add("Qty", System.Type.GetType("System.String"))
        dtResult.Columns.Add("SubTotal", System.Type.GetType("System.String"))
        dtResult.Columns.Add("Discount", System.Type.GetType("System.String"))
        dtResult.Columns.Add("Total", System.Type.GetType("System.String"))

        ' DtHead supplies one block per record, DtTemp the item lines, DtPromotion the promotion
        ' lines and DtReceiveBy the staff line. All four are loaded once for the transaction and
        ' then filtered in memory per block.
        DtHead = GetRecordOrderTransactionByTransactionID(objDB, objCnn, TransactionID, ComputerID)
        DtTemp = GetRecordOrderDetail(objDB, objCnn, TransactionID, ComputerID)
        DtPromotion = GetRecordPromotionByTransactionID(objDB, objCnn, TransactionID, ComputerID)
        ' DtReceiveBy is built from the same query text as DtHead, so it holds the same rows. It
        ' is filtered separately for each block below.
        DtReceiveBy = GetReceiveBy(objDB, objCnn, TransactionID, ComputerID)

        ' The display mode is read from productlevel using ShopID as its key. Modes 1 and 2 differ
        ' in how service charge and VAT are shown. A missing row or any other value returns the
        ' table with columns and no rows.
        DtCheckVat = objDB.List("select DisplayReceiptVATableType from productlevel where productlevelid=" & ShopID, objCnn)

        Dim LocationDo = ""
        Dim LocationDoSh As String = ""

        ' These totals belong to one block. They are reset at the top of each DtHead row and
        ' printed in that block's Summary and Grand Total rows.
        Dim ProductAmount As Double
        Dim PriceProductAmount As Double = 0
        Dim TotalSalePrice As Double = 0
        Dim TotalDiscount As Double = 0

        Dim ServiceCharge As Double = 0

        ' CountRowResult counts finished blocks and keeps the caption row off after the last one.
        Dim CountRowResult As Integer = 0

        If DtCheckVat.Rows.Count > 0 Then
            ' Only the first productlevel row is read. Both branches build the same block layout;
            ' they differ in the fallback receipt label and in the charge and total rows.
            If DtCheckVat.Rows(0)("DisplayReceiptVATableType") = 1 Then
                For i As Integer = 0 To DtHead.Rows.Count - 1
                    TotalDiscount = 0
                    ProductAmount = 0
                    PriceProductAmount = 0
                    TotalSalePrice = 0
                    ServiceCharge = 0
                    ' Each For ti = 1 To 1 loop runs exactly once. The row is first filled with ""
                    ' so that no column stays DBNull.
                    For ti As Integer = 1 To 1
                        Dim PrintBill As String = ""
                        drReceipt = dtResult.NewRow
                        For c As Integer = 0 To dtResult.Columns.Count - 1
                            drReceipt(c) = ""
                        Next
                        If ti = 1 Then
                            ' FrontFunctionID 3 titles the block with its print number, for
                            ' example "Print Bill # 2". A FrontFunctionID other than 3 or 4 gets
                            ' an empty title, but its block is still written.
                            If DtHead.Rows(i)("FrontFunctionID") = 3 Then
                                PrintBill = "Print Bill # " & DtHead.Rows(i)("CurrentNoPrintBillDetail")
                            ElseIf DtHead.Rows(i)("FrontFunctionID") = 4 Then
                                PrintBill = "Receipt "
                            Else
                                PrintBill = ""
                            End If
                            drReceipt("ProductCode") = PrintBill
                            drReceipt("ProductName") = "1"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = ""
                            drReceipt("Total") = ""
                        End If
                        dtResult.Rows.Add(drReceipt)
                    Next

                    For ti As Integer = 1 To 1
                        drReceipt = dtResult.NewRow
                        For c As Integer = 0 To dtResult.Columns.Count - 1
                            drReceipt(c) = ""
                        Next
                        If ti = 1 Then
                            If DtHead.Rows(i)("ReceiptNumber") = "" Then
                                ' The label is "N/A-" plus the TransactionID/ComputerID pair, then
                                ' " : " and RecordDateTime as day, full month name in the current
                                ' culture, four-digit year and time.
                                drReceipt("ProductCode") = "N/A" & "-" & DtHead.Rows(i)("TransactionID") & "/" & DtHead.Rows(i)("ComputerID") & " : " & Format(DtHead.Rows(i)("RecordDateTime"), "d MMMM yyyy HH:mm:ss")
                            Else
                                drReceipt("ProductCode") = DtHead.Rows(i)("ReceiptNumber") & " : " & Format(DtHead.Rows(i)("RecordDateTime"), "d MMMM yyyy HH:mm:ss")
                            End If
                            drReceipt("ProductName") = "1"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = ""
                            drReceipt("Total") = ""
                        End If
                        dtResult.Rows.Add(drReceipt)
                    Next

                    ' The filter adds FrontFunctionID, the print count and RecordId to the
                    ' transaction keys. This keeps each record's lines under its own header
                    ' instead of repeating every line of the transaction for every print and the
                    ' receipt.
                    strExpression = "TransactionID=" & DtHead.Rows(i)("TransactionID") & " And ComputerID=" & DtHead.Rows(i)("ComputerID") & _
                                    " And FrontFunctionID=" & DtHead.Rows(i)("FrontFunctionID") & " And CurrentNoPrintBillDetail=" & DtHead.Rows(i)("CurrentNoPrintBillDetail") & " And RecordId=" & DtHead.Rows(i)("RecordID")
                    ' A block whose record has no detail lines writes no item rows. Its Summary
                    ' row then shows zero totals.
                    RowReceipt = DtTemp.Select(strExpression)
                    If RowReceipt.GetUpperBound(0) >= 0 Then
                        For j As Integer = 0 To RowReceipt.Length - 1
                            drReceipt = dtResult.NewRow
                            ' A line without a matching product shows OtherProductName and an
                            ' empty code.
                            If IsDBNull(RowReceipt(j)("ProductID")) Then
                                drReceipt("ProductCode") = ""
                                drReceipt("ProductName") = RowReceipt(j)("OtherProductName")
                            Else
                                drReceipt("ProductCode") = RowReceipt(j)("ProductCode")
                                drReceipt("ProductName") = RowReceipt(j)("ProductName")
                            End If
                            ' UnitPrice comes from PricePerUnit and SubTotal from TotalPrice. The
                            ' Summary row adds up Qty, SubTotal, Discount and Total, but not
                            ' UnitPrice.
                            drReceipt("UnitPrice") = Format(RowReceipt(j)("PricePerUnit"), "#,##0.00")
                            drReceipt("Qty") = Format(RowReceipt(j)("Amount"), "#,##0")
                            ProductAmount = ProductAmount + RowReceipt(j)("Amount")
                            drReceipt("SubTotal") = Format(RowReceipt(j)("TotalPrice"), "#,##0.00")
                            PriceProductAmount = PriceProductAmount + RowReceipt(j)("TotalPrice")
                            ' The per-line Discount column is TotalPrice minus SalePrice. For
                            ' example, 100.00 − 90.00 shows 10.00.
                            drReceipt("Discount") = Format(RowReceipt(j)("TotalPrice") - RowReceipt(j)("SalePrice"), "#,##0.00")
                            TotalDiscount = TotalDiscount + (RowReceipt(j)("TotalPrice") - RowReceipt(j)("SalePrice"))
                            drReceipt("Total") = Format(RowReceipt(j)("SalePrice"), "#,##0.00")
                            TotalSalePrice = TotalSalePrice + RowReceipt(j)("SalePrice")
                            dtResult.Rows.Add(drReceipt)
                        Next
                    End If

                    For ti As Integer = 1 To 1
                        drReceipt = dtResult.NewRow
                        For c As Integer = 0 To dtResult.Columns.Count - 1
                            drReceipt(c) = ""
                        Next
                        If ti = 1 Then
                            drReceipt("ProductCode") = ""
                            ' For example, a line of 2 items with TotalPrice 100.00 and SalePrice
                            ' 90.00 plus a line of 1 item with both prices 30.00 give a Summary of
                            ' Qty 3, SubTotal 130.00, Discount 10.00 and Total 120.00.
                            drReceipt("ProductName") = "2"
                            drReceipt("UnitPrice") = "Summary"
                            drReceipt("Qty") = Format(ProductAmount, "#,##0")
                            drReceipt("SubTotal") = Format(PriceProductAmount, "#,##0.00")
                            drReceipt("Discount") = Format(TotalDiscount, "#,##0.00")
                            drReceipt("Total") = Format(TotalSalePrice, "#,##0.00")
                        End If
                        dtResult.Rows.Add(drReceipt)
                    Next

                    ' Mode 1 shows the service charge and its VAT as one amount. The service
                    ' charge and grand total rows are added only when that sum is positive. For
                    ' example, sales of 1,000.00 with a service charge of 100.00 and VAT of 7.00
                    ' give ServiceCharge 107.00 and Grand Total 1,107.00.
                    If (DtHead.Rows(i)("Servicecharge") + DtHead.Rows(i)("ServiceChargeVat")) > 0 Then

                        For ti As Integer = 1 To 1
                            drReceipt = dtResult.NewRow
                            For c As Integer = 0 To dtResult.Columns.Count - 1
                                drReceipt(c) = ""
                            Next
                            If ti = 1 Then
                                drReceipt("ProductCode") = ""
                                drReceipt("ProductName") = "3"
                                drReceipt("UnitPrice") = ""
                                drReceipt("Qty") = ""
                                drReceipt("SubTotal") = ""
                                drReceipt("Discount") = "ServiceCharge"
                                drReceipt("Total") = Format(DtHead.Rows(i)("Servicecharge") + DtHead.Rows(i)("ServiceChargeVat"), "#,##0.00")
                                ' ServiceCharge keeps the same sum so the Grand Total row can add
                                ' it. It stays 0 when these rows are skipped.
                                ServiceCharge = DtHead.Rows(i)("Servicecharge") + DtHead.Rows(i)("ServiceChargeVat")

                            End If
                            dtResult.Rows.Add(drReceipt)
                        Next

                        For Ti As Integer = 1 To 1
                            drReceipt = dtResult.NewRow
                            For c As Integer = 0 To dtResult.Columns.Count - 1
                                drReceipt(c) = ""
                            Next
                            If Ti = 1 Then
                                drReceipt("ProductCode") = ""
                                drReceipt("ProductName") = "3"
                                drReceipt("UnitPrice") = ""
                                drReceipt("Qty") = ""
                                drReceipt("SubTotal") = ""
                                drReceipt("Discount") = "Grand Total"
                                ' In mode 1 the Grand Total is the Summary total plus the combined
                                ' charge. TransactionExcludeVAT is not added.
                                drReceipt("Total") = Format(TotalSalePrice + ServiceCharge, "#,##0.00")

                            End If
                            dtResult.Rows.Add(drReceipt)
                        Next
                    End If

                    For Ti As Integer = 1 To 1
                        drReceipt = dtResult.NewRow
                        For c As Integer = 0 To dtResult.Columns.Count - 1
                            drReceipt(c) = ""
                        Next
                        If Ti = 1 Then
                            drReceipt("ProductCode") = ""
                            drReceipt("ProductName") = "1"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            ' This spacer row is coded "1" and carries only a single space in
                            ' Discount. It separates the totals from the promotion and staff
                            ' lines.
                            drReceipt("Discount") = " "
                            drReceipt("Total") = ""
                        End If
                        dtResult.Rows.Add(drReceipt)
                    Next

                    ' DtPromotion is checked for rows before filtering, so a transaction without
                    ' promotions skips the Select. Each matching promotion line becomes a row
                    ' coded "5".
                    If DtPromotion.Rows.Count > 0 Then
                        strExpression = "TransactionID=" & DtHead.Rows(i)("TransactionID") & " And ComputerID=" & DtHead.Rows(i)("ComputerID") & _
                                        " And FrontFunctionID=" & DtHead.Rows(i)("FrontFunctionID") & " And CurrentNoPrintBillDetail=" & DtHead.Rows(i)("CurrentNoPrintBillDetail") & " And RecordId=" & DtHead.Rows(i)("RecordID")
                        RowReceipt = DtPromotion.Select(strExpression)
                        If RowReceipt.GetUpperBound(0) >= 0 Then
                            For j As Integer = 0 To RowReceipt.Length - 1
                                drReceipt = dtResult.NewRow
                                drReceipt("ProductCode") = "Promotion Info : " & RowReceipt(j)("PromotionPriceName")
                                drReceipt("ProductName") = "5"
                                drReceipt("UnitPrice") = ""
                                drReceipt("Qty") = ""
                                drReceipt("SubTotal") = ""
                                drReceipt("Discount") = ""
                                ' TotalDiscount here is the promotion line's column, not the local
                                ' accumulator of the same name.
                                drReceipt("Total") = Format(RowReceipt(j)("TotalDiscount"), "#,##0.00")
                                dtResult.Rows.Add(drReceipt)
                            Next
                        End If
                    End If
                    strExpression = "TransactionID=" & DtHead.Rows(i)("TransactionID") & " And ComputerID=" & DtHead.Rows(i)("ComputerID") & _
                                    " And FrontFunctionID=" & DtHead.Rows(i)("FrontFunctionID") & " And CurrentNoPrintBillDetail=" & DtHead.Rows(i)("CurrentNoPrintBillDetail") & " And RecordId=" & DtHead.Rows(i)("RecordID")

                    ' The staff line is found with the same five keys, so each block names the
                    ' staff of its own record.
                    RowReceipt = DtReceiveBy.Select(strExpression)
                    If RowReceipt.GetUpperBound(0) >= 0 Then
                        ' A bill print (FrontFunctionID 3) names the staff who printed it. Any
                        ' other record gets the payment list and then the receiving staff.
                        If RowReceipt(0)("FrontFunctionID") = 3 Then
                            drReceipt = dtResult.NewRow
                            drReceipt("ProductCode") = "Printed By : " & RowReceipt(0)("StaffFirstName") & "  " & RowReceipt(0)("StaffLastName")
                            drReceipt("ProductName") = "1"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = ""
                            drReceipt("Total") = ""
                            dtResult.Rows.Add(drReceipt)
                        Else
                            Dim DtPayment As DataTable

                            ' The payment list always comes from the transaction's receipt record,
                            ' so it is the same for every non-bill record of the transaction.
                            DtPayment = ListPaymentType(objDB, objCnn, DtHead.Rows(i)("TransactionID"), DtHead.Rows(i)("ComputerID"))
                            ' When the receipt record has no pay lines, the Payment row is left
                            ' out, but the Received By row is still written.
                            If DtPayment.Rows.Count > 0 Then
                                Dim vPayment As String = ""
                                For ip As Integer = 0 To DtPayment.Rows.Count - 1
                                    If vPayment = "" Then
                                        ' Payments are written as "type : amount" pairs joined by
                                        ' commas, for example "Cash : 500.00,Card : 200.00".
                                        vPayment = DtPayment.Rows(ip)("PayType") & " : " & Format(DtPayment.Rows(ip)("Amount"), "#,##0.00")
                                    Else
                                        vPayment += "," & DtPayment.Rows(ip)("PayType") & " : " & Format(DtPayment.Rows(ip)("Amount"), "#,##0.00")
                                    End If
                                Next
                                drReceipt = dtResult.NewRow
                                drReceipt("ProductCode") = "Payment : " & vPayment
                                drReceipt("ProductName") = "1"
                                drReceipt("UnitPrice") = ""
                                drReceipt("Qty") = ""
                                drReceipt("SubTotal") = ""
                                drReceipt("Discount") = ""
                                drReceipt("Total") = ""
                                dtResult.Rows.Add(drReceipt)
                            End If
                            drReceipt = dtResult.NewRow
                            drReceipt("ProductCode") = "Received By : " & RowReceipt(0)("StaffFirstName") & "  " & RowReceipt(0)("StaffLastName")
                            drReceipt("ProductName") = "1"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = ""
                            drReceipt("Total") = ""
                            dtResult.Rows.Add(drReceipt)
                        End If
                    End If

                    For ti As Integer = 1 To 1
                        drReceipt = dtResult.NewRow
                        For c As Integer = 0 To dtResult.Columns.Count - 1
                            drReceipt(c) = ""
                        Next
                        If ti = 1 Then
                            drReceipt("ProductCode") = ""
                            ' The separator row is coded "4" and closes the block.
                            drReceipt("ProductName") = "4"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = ""
                            drReceipt("Total") = ""
                        End If
                        dtResult.Rows.Add(drReceipt)
                    Next

                    CountRowResult = CountRowResult + 1

                    ' Column captions are repeated before each following record but not after the
                    ' last one.
                    If CountRowResult < DtHead.Rows.Count Then
                        ' LocationDo joins the record's FrontFunctionID and print number, for
                        ' example "3/2" for the second bill print.
                        LocationDo = DtHead.Rows(i)("FrontFunctionID") & "/" & DtHead.Rows(i)("CurrentNoPrintBillDetail")

                        If LocationDo <> LocationDoSh Then

                            For Ti As Integer = 1 To 1
                                drReceipt = dtResult.NewRow
                                For c As Integer = 0 To dtResult.Columns.Count - 1
                                    drReceipt(c) = ""
                                Next
                                If Ti = 1 Then
                                    ' The caption row is written as data, so the next block starts
                                    ' under its own column headings.
                                    drReceipt("ProductCode") = "Code"
                                    drReceipt("ProductName") = "ProductName"
                                    drReceipt("UnitPrice") = "UnitPrice"
                                    drReceipt("Qty") = "Qty"
                                    drReceipt("SubTotal") = "SubTotal"
                                    drReceipt("Discount") = "Discount"
                                    drReceipt("Total") = "Total"
                                End If
                                dtResult.Rows.Add(drReceipt)
                            Next

                        End If
                    End If

                Next
            ElseIf DtCheckVat.Rows(0)("DisplayReceiptVATableType") = 2 Then
                ' Mode 2 repeats the mode 1 block layout. It differs in the fallback receipt label
                ' and in the separate ServiceCharge and VAT rows.
                For i As Integer = 0 To DtHead.Rows.Count - 1

                    TotalDiscount = 0
                    ProductAmount = 0
                    PriceProductAmount = 0
                    TotalSalePrice = 0
                    ServiceCharge = 0
                    For ti As Integer = 1 To 1
                        Dim PrintBill As String = ""
                        drReceipt = dtResult.NewRow
                        For c As Integer = 0 To dtResult.Columns.Count - 1
                            drReceipt(c) = ""
                        Next
                        If ti = 1 Then
                            If DtHead.Rows(i)("FrontFunctionID") = 3 Then
                                PrintBill = "Print Bill # " & DtHead.Rows(i)("CurrentNoPrintBillDetail")
                            ElseIf DtHead.Rows(i)("FrontFunctionID") = 4 Then
                                PrintBill = "Receipt "
                            Else
                                PrintBill = ""
                            End If
                            drReceipt("ProductCode") = PrintBill
                            drReceipt("ProductName") = "1"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = ""
                            drReceipt("Total") = ""
                        End If
                        dtResult.Rows.Add(drReceipt)
                    Next

                    For ti As Integer = 1 To 1
                        drReceipt = dtResult.NewRow
                        For c As Integer = 0 To dtResult.Columns.Count - 1
                            drReceipt(c) = ""
                        Next
                        If ti = 1 Then
                            If DtHead.Rows(i)("ReceiptNumber") = "" Then
                                ' In mode 2 the fallback label is TransactionID/ComputerID without
                                ' the "N/A-" prefix used in mode 1.
                                drReceipt("ProductCode") = DtHead.Rows(i)("TransactionID") & "/" & DtHead.Rows(i)("ComputerID") & " : " & Format(DtHead.Rows(i)("RecordDateTime"), "d MMMM yyyy HH:mm:ss")
                            Else
                                drReceipt("ProductCode") = DtHead.Rows(i)("ReceiptNumber") & " : " & Format(DtHead.Rows(i)("RecordDateTime"), "d MMMM yyyy HH:mm:ss")
                            End If
                            drReceipt("ProductName") = "1"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = ""
                            drReceipt("Total") = ""
                        End If
                        dtResult.Rows.Add(drReceipt)
                    Next

                    strExpression = "TransactionID=" & DtHead.Rows(i)("TransactionID") & " And ComputerID=" & DtHead.Rows(i)("ComputerID") & _
                                    " And FrontFunctionID=" & DtHead.Rows(i)("FrontFunctionID") & " And CurrentNoPrintBillDetail=" & DtHead.Rows(i)("CurrentNoPrintBillDetail") & " And RecordId=" & DtHead.Rows(i)("RecordID")
                    RowReceipt = DtTemp.Select(strExpression)
                    If RowReceipt.GetUpperBound(0) >= 0 Then
                        For j As Integer = 0 To RowReceipt.Length - 1
                            drReceipt = dtResult.NewRow
                            If IsDBNull(RowReceipt(j)("ProductID")) Then
                                drReceipt("ProductCode") = ""
                                drReceipt("ProductName") = RowReceipt(j)("OtherProductName")
                            Else
                                drReceipt("ProductCode") = RowReceipt(j)("ProductCode")
                                drReceipt("ProductName") = RowReceipt(j)("ProductName")
                            End If
                            drReceipt("UnitPrice") = Format(RowReceipt(j)("PricePerUnit"), "#,##0.00")
                            drReceipt("Qty") = Format(RowReceipt(j)("Amount"), "#,##0")
                            ProductAmount = ProductAmount + RowReceipt(j)("Amount")
                            drReceipt("SubTotal") = Format(RowReceipt(j)("TotalPrice"), "#,##0.00")
                            PriceProductAmount = PriceProductAmount + RowReceipt(j)("TotalPrice")
                            drReceipt("Discount") = Format(RowReceipt(j)("TotalPrice") - RowReceipt(j)("SalePrice"), "#,##0.00")
                            TotalDiscount = TotalDiscount + (RowReceipt(j)("TotalPrice") - RowReceipt(j)("SalePrice"))
                            drReceipt("Total") = Format(RowReceipt(j)("SalePrice"), "#,##0.00")
                            TotalSalePrice = TotalSalePrice + RowReceipt(j)("SalePrice")
                            dtResult.Rows.Add(drReceipt)
                        Next
                    End If

                    For ti As Integer = 1 To 1
                        drReceipt = dtResult.NewRow
                        For c As Integer = 0 To dtResult.Columns.Count - 1
                            drReceipt(c) = ""
                        Next
                        If ti = 1 Then
                            drReceipt("ProductCode") = ""
                            drReceipt("ProductName") = "2"
                            drReceipt("UnitPrice") = "Summary"
                            drReceipt("Qty") = Format(ProductAmount, "#,##0")
                            drReceipt("SubTotal") = Format(PriceProductAmount, "#,##0.00")
                            drReceipt("Discount") = Format(TotalDiscount, "#,##0.00")
                            drReceipt("Total") = Format(TotalSalePrice, "#,##0.00")
                        End If
                        dtResult.Rows.Add(drReceipt)
                    Next

                    ' Mode 2 lists the service charge and the VAT as separate rows, each only when
                    ' its own amount is positive.
                    If DtHead.Rows(i)("Servicecharge") > 0 Then

                        For ti As Integer = 1 To 1
                            drReceipt = dtResult.NewRow
                            For c As Integer = 0 To dtResult.Columns.Count - 1
                                drReceipt(c) = ""
                            Next
                            If ti = 1 Then
                                drReceipt("ProductCode") = ""
                                drReceipt("ProductName") = "3"
                                drReceipt("UnitPrice") = ""
                                drReceipt("Qty") = ""
                                drReceipt("SubTotal") = ""
                                drReceipt("Discount") = "ServiceCharge"
                                drReceipt("Total") = Format(DtHead.Rows(i)("Servicecharge"), "#,##0.00")
                                ' ServiceCharge is set here, but the mode 2 Grand Total below adds
                                ' the header's Servicecharge column directly rather than this
                                ' variable.
                                ServiceCharge = DtHead.Rows(i)("Servicecharge")

                            End If
                            dtResult.Rows.Add(drReceipt)
                        Next
                    End If

                    ' The test is on the sum of the two VAT parts, not on each part alone.
                    If DtHead.Rows(i)("ServiceChargeVat") + DtHead.Rows(i)("TransactionExcludeVAT") > 0 Then

                        For ti As Integer = 1 To 1
                            drReceipt = dtResult.NewRow
                            For c As Integer = 0 To dtResult.Columns.Count - 1
                                drReceipt(c) = ""
                            Next
                            If ti = 1 Then
                                drReceipt("ProductCode") = ""
                                drReceipt("ProductName") = "3"
                                drReceipt("UnitPrice") = ""
                                drReceipt("Qty") = ""
                                drReceipt("SubTotal") = ""
                                drReceipt("Discount") = "VAT"
                                ' The VAT row adds TransactionExcludeVAT to the VAT on the service
                                ' charge. For example, 7.00 + 70.00 shows 77.00.
                                drReceipt("Total") = Format(DtHead.Rows(i)("ServiceChargeVat") + DtHead.Rows(i)("TransactionExcludeVAT"), "#,##0.00")
                            End If
                            dtResult.Rows.Add(drReceipt)
                        Next
                    End If

                    For ti As Integer = 1 To 1
                        drReceipt = dtResult.NewRow
                        For c As Integer = 0 To dtResult.Columns.Count - 1
                            drReceipt(c) = ""
                        Next
                        If ti = 1 Then
                            drReceipt("ProductCode") = ""
                            drReceipt("ProductName") = "3"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = "Grand Total"
                            ' Mode 2 always prints a grand total: sales + service charge +
                            ' service-charge VAT + TransactionExcludeVAT. For example, 1,000.00 +
                            ' 100.00 + 7.00 + 70.00 = 1,177.00.
                            drReceipt("Total") = Format(TotalSalePrice + DtHead.Rows(i)("Servicecharge") + DtHead.Rows(i)("ServiceChargeVat") + DtHead.Rows(i)("TransactionExCludeVat"), "#,##0.00")
                        End If
                        dtResult.Rows.Add(drReceipt)
                    Next

                    For ti As Integer = 1 To 1
                        drReceipt = dtResult.NewRow
                        For c As Integer = 0 To dtResult.Columns.Count - 1
                            drReceipt(c) = ""
                        Next
                        If ti = 1 Then
                            drReceipt("ProductCode") = ""
                            drReceipt("ProductName") = "1"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = " "
                            drReceipt("Total") = ""
                        End If
                        dtResult.Rows.Add(drReceipt)
                    Next

                    If DtPromotion.Rows.Count > 0 Then
                        strExpression = "TransactionID=" & DtHead.Rows(i)("TransactionID") & " And ComputerID=" & DtHead.Rows(i)("ComputerID") & _
                                        " And FrontFunctionID=" & DtHead.Rows(i)("FrontFunctionID") & " And CurrentNoPrintBillDetail=" & DtHead.Rows(i)("CurrentNoPrintBillDetail") & " And RecordId=" & DtHead.Rows(i)("RecordID")
                        RowReceipt = DtPromotion.Select(strExpression)
                        If RowReceipt.GetUpperBound(0) >= 0 Then
                            For j As Integer = 0 To RowReceipt.Length - 1
                                drReceipt = dtResult.NewRow
                                drReceipt("ProductCode") = "Promotion Info : " & RowReceipt(j)("PromotionPriceName")
                                drReceipt("ProductName") = "5"
                                drReceipt("UnitPrice") = ""
                                drReceipt("Qty") = ""
                                drReceipt("SubTotal") = ""
                                drReceipt("Discount") = ""
                                drReceipt("Total") = Format(RowReceipt(j)("TotalDiscount"), "#,##0.00")
                                dtResult.Rows.Add(drReceipt)
                            Next
                        End If
                    End If

                    strExpression = "TransactionID=" & DtHead.Rows(i)("TransactionID") & " And ComputerID=" & DtHead.Rows(i)("ComputerID") & _
                                    " And FrontFunctionID=" & DtHead.Rows(i)("FrontFunctionID") & " And CurrentNoPrintBillDetail=" & DtHead.Rows(i)("CurrentNoPrintBillDetail") & " And RecordId=" & DtHead.Rows(i)("RecordID")
                    RowReceipt = DtReceiveBy.Select(strExpression)

                    If RowReceipt.GetUpperBound(0) >= 0 Then
                        If RowReceipt(0)("FrontFunctionID") = 3 Then
                            drReceipt = dtResult.NewRow
                            drReceipt("ProductCode") = "Printed By : " & RowReceipt(0)("StaffFirstName") & "  " & RowReceipt(0)("StaffLastName")
                            drReceipt("ProductName") = "1"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = ""
                            drReceipt("Total") = ""
                            dtResult.Rows.Add(drReceipt)
                        Else
                            Dim DtPaymentTypes As DataTable

                            DtPaymentTypes = ListPaymentType(objDB, objCnn, DtHead.Rows(i)("TransactionID"), DtHead.Rows(i)("ComputerID"))
                            If DtPaymentTypes.Rows.Count > 0 Then
                                Dim vPayment As String = ""
                                For ip As Integer = 0 To DtPaymentTypes.Rows.Count - 1
                                    If vPayment = "" Then
                                        vPayment = DtPaymentTypes.Rows(ip)("PayType") & " : " & Format(DtPaymentTypes.Rows(ip)("Amount"), "#,##0.00")
                                    Else
                                        vPayment += "," & DtPaymentTypes.Rows(ip)("PayType") & " : " & Format(DtPaymentTypes.Rows(ip)("Amount"), "#,##0.00")
                                    End If
                                Next
                                drReceipt = dtResult.NewRow
                                drReceipt("ProductCode") = "Payment : " & vPayment
                                drReceipt("ProductName") = "1"
                                drReceipt("UnitPrice") = ""
                                drReceipt("Qty") = ""
                                drReceipt("SubTotal") = ""
                                drReceipt("Discount") = ""
                                drReceipt("Total") = ""
                                dtResult.Rows.Add(drReceipt)
                            End If
                            drReceipt = dtResult.NewRow
                            drReceipt("ProductCode") = "Received By : " & RowReceipt(0)("StaffFirstName") & "  " & RowReceipt(0)("StaffLastName")
                            drReceipt("ProductName") = "1"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = ""
                            drReceipt("Total") = ""
                            dtResult.Rows.Add(drReceipt)
                        End If
                    End If

                    For ti As Integer = 1 To 1
                        drReceipt = dtResult.NewRow
                        For c As Integer = 0 To dtResult.Columns.Count - 1
                            drReceipt(c) = ""
                        Next
                        If ti = 1 Then
                            drReceipt("ProductCode") = ""
                            drReceipt("ProductName") = "4"
                            drReceipt("UnitPrice") = ""
                            drReceipt("Qty") = ""
                            drReceipt("SubTotal") = ""
                            drReceipt("Discount") = ""
                            drReceipt("Total") = ""
                        End If
                        dtResult.Rows.Add(drReceipt)
                    Next

                    CountRowResult = CountRowResult + 1

                    If CountRowResult < DtHead.Rows.Count Then
                        LocationDo = DtHead.Rows(i)("FrontFunctionID") & "/" & DtHead.Rows(i)("CurrentNoPrintBillDetail")

                        If LocationDo <> LocationDoSh Then

                            For ti As Integer = 1 To 1
                                drReceipt = dtResult.NewRow
                                For c As Integer = 0 To dtResult.Columns.Count - 1
                                    drReceipt(c) = ""
                                Next
                                If ti = 1 Then
                                    drReceipt("ProductCode") = "Code"
                                    drReceipt("ProductName") = "ProductName"
                                    drReceipt("UnitPrice") = "UnitPrice"
                                    drReceipt("Qty") = "Qty"
                                    drReceipt("SubTotal") = "SubTotal"
                                    drReceipt("Discount") = "Discount"
                                    drReceipt("Total") = "Total"
                                End If
                                dtResult.Rows.Add(drReceipt)
                            Next

                        End If
                    End If
                Next
            End If
        End If

        ' The returned table is the caller's dtResult, which also holds the rows through the ByRef
        ' argument.
        Return dtResult

    End Function

    ''' <summary>
    ''' Returns the product groups of one ProductLevelID that are not marked deleted.
    ''' </summary>
    Public Function ListProductGroup(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal ProductLevelID As Integer) As DataTable
        Dim strSQL As String

        ' Only groups with Deleted=0 are returned, in no stated order. ProductLevelID is
        ' concatenated as plain digits.
        strSQL = "Select ProductLevelID,ProductGroupID,ProductGroupCode,ProductGroupName  From productgroup Where Deleted=0 And ProductLevelID=" & ProductLevelID
        Return objDB.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' For each shop and each staff member with access to it, lists product groups, the products
    ''' sold with quantities, sub totals, discounts and percentages of the staff's totals, then
    ''' group totals and a staff grand total. Only transactions with TransactionStatusID 2 in the
    ''' inclusive date range count.
    ''' </summary>
    Public Function GetReportByStaff(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal ProductLevelID As Integer, ByVal Staffid As Integer, ByVal StartDate As Date, ByVal EndDate As Date, ByRef dtData As DataTable) As DataTable
        Dim DtTempProduct As New DataTable
        Dim DtTempRole As New DataTable
        Dim DtStaff As DataTable
        Dim DtProductGroup As DataTable
        Dim DtTempData As DataTable
        Dim DtSumData As DataTable
        Dim DtDataTopSheet As DataTable

        Dim strProductLevel As String = ""
        Dim strStaffRole As String = ""
        Dim StrStaff As String = ""
        Dim strSQL As String
        Dim strExpression As String
        Dim strExpression2 As String
        Dim RowStaffHD As String
        Dim StaffIDNoSpace As String
        Dim ProductIDNoSpace As String
        Dim StrProductLevelIDNoSpace As String
        Dim vShopIDSh As String
        Dim RowStaff() As DataRow
        Dim dr As DataRow
        Dim RowProduct() As DataRow
        Dim RowProductHD() As DataRow
        Dim RowProductOrderDetail() As DataRow
        Dim SubGrandTotalAmount As Double
        Dim GrandTotalAmount As Double

        ' The base query takes shops only (IsShop=1, productlevelid above 1). A ProductLevelID of
        ' -1 keeps all of them; any other value narrows the list to that one shop.
        strSQL = "Select * From ProductLevel Where deleted=0 And Isshop=1 and productlevelid >1"

        Dim Amount As Double
        Dim Discount As Double
        Dim TotalAmount As Double
        Dim TotalPriceProduct As Double
        Dim TotalSale As Double
        Dim TotalTotalAmount As Double

        ' Only -1 skips the shop filter. Any other value of 1 or below matches no shop, because of
        ' the productlevelid >1 condition.
        If ProductLevelID <> -1 Then
            strSQL = strSQL & " and Productlevelid=" & ProductLevelID
        End If
        DtTempProduct = objDB.List(strSQL, objCnn)

        ' Comma-joined ids for the IN lists of the following queries, for example "3,5,8".
        For i As Integer = 0 To DtTempProduct.Rows.Count - 1
            If strProductLevel = "" Then
                strProductLevel = DtTempProduct.Rows(i)("Productlevelid")
            Else
                strProductLevel &= "," & DtTempProduct.Rows(i)("Productlevelid")
            End If
        Next
        ' With no shops, the literal NULL keeps the following IN lists valid SQL. IN (NULL)
        ' matches no row, so every later query comes back empty.
        If strProductLevel = "" Then strProductLevel = "NULL"


        ' Roles are reached through StaffAccess, so only roles with access to at least one
        ' selected shop are listed. Group By removes repeats when a role has access to several
        ' shops.
        strSQL = "Select a.StaffRoleID,a.StaffRoleName From Staffrole a,StaffAccess b,ProductLevel c " & _
                 "Where a.StaffRoleID = b.StaffRoleID And b.ProductLevelID = c.ProductLevelID And a.Deleted=0 And c.ProductLevelID in (" & strProductLevel & ")"
        strSQL = strSQL & " Group By a.StaffRoleID,a.StaffRoleName"

        DtTempRole = objDB.List(strSQL, objCnn)

        For i As Integer = 0 To DtTempRole.Rows.Count - 1
            If strStaffRole = "" Then
                strStaffRole = DtTempRole.Rows(i)("StaffRoleID")
            Else
                strStaffRole &= "," & DtTempRole.Rows(i)("StaffRoleID")
            End If
        Next
        ' The same NULL fallback as for shops applies when no role is found.
        If strStaffRole = "" Then strStaffRole = "NULL"

        ' Returns staff whose role has access to the selected shops, one row per staff member and
        ' shop.
        strSQL = "Select c.ProductLevelID,s.StaffID,s.StaffCode,s.StaffFirstName,s.StaffLastName,concat(s.staffcode,':',s.stafffirstname,' ',s.stafflastname)as stafffullname From Staffrole a,StaffAccess b,ProductLevel c, Staffs s Where a.StaffRoleID = b.StaffRoleID And b.ProductLevelID = c.ProductLevelID And a.StaffRoleID=s.StaffRoleID And a.Deleted=0 And s.Deleted=0 And a.StaffRoleID in(" & strStaffRole & ") And c.ProductlevelID in(" & strProductLevel & ") Group By s.StaffID,c.ProductLevelID"

        ' Grouping by StaffID and shop keeps one row per staff member and shop even when the staff
        ' member's role has several access rows for that shop. stafffullname is the "code:first
        ' last" label shown in the staff header row.
        DtStaff = objDB.List(strSQL, objCnn)
        For i As Integer = 0 To DtStaff.Rows.Count - 1
            If StrStaff = "" Then
                StrStaff = DtStaff.Rows(i)("staffid")
            Else
                StrStaff &= "," & DtStaff.Rows(i)("staffid")
            End If
        Next
        If StrStaff = "" Then StrStaff = "NULL"

        ' Returns one row per product group a staff member ordered in the range. These rows drive
        ' the group headers below.
        strSQL = "Select a.ShopID,b.orderstaffid,a.TransactionID,a.ComputerID,a.SaleDate,g.ProductGroupID, g.ProductGroupCode, g.ProductGroupName From ordertransaction a Inner Join orderdetail b on a.TransactionID=b.TransactionID And a.ComputerID=b.ComputerID Left Join products p on b.ProductID=p.ProductID Inner Join productdept d on p.ProductDeptID=d.ProductDeptID Inner Join productgroup g on d.ProductGroupID=g.ProductGroupID Where a.TransactionStatusID=2 And a.SaleDate >=" & DbUtils.FormatDate(StartDate) & " And a.SaleDate <=" & DbUtils.FormatDate(EndDate) & " And b.orderstaffid in (" & StrStaff & ")"
        ' The shop filter is repeated on each order query. When one shop is chosen, sales the same
        ' staff made in other shops are therefore excluded.
        If ProductLevelID <> -1 Then
            strSQL = strSQL & " And a.ShopID=" & ProductLevelID
        End If
        ' Each DtProductGroup row stands for one product group sold by one staff member in one
        ' shop. The loop below selects these rows by staff and shop and writes one group heading
        ' per row.
        strSQL = strSQL & " Group by g.ProductGroupID, b.orderstaffid, a.ShopID Order by b.orderstaffid"

        DtProductGroup = objDB.List(strSQL, objCnn)

        ' Returns sums per product, group, staff and shop. These become the item rows.
        strSQL = "Select a.shopid,b.orderstaffid,a.TransactionID,a.ComputerID,a.SaleDate,g.ProductGroupID,g.ProductGroupName,p.ProductID,p.ProductCode,p.ProductName,b.OtherFoodName,sum(b.Amount) as Amount,sum(c.SalePrice) as SalePrice,sum(c.TotalRetailPrice) as TotalRetailPrice,sum(c.TotalPrice) as TotalPrice From ordertransaction a Inner Join orderdetail b on a.TransactionID=b.TransactionID And a.ComputerID=b.ComputerID Inner Join orderdiscountdetail c on b.TransactionID=c.TransactionID And c.ComputerID=b.ComputerID And c.OrderdetailID=b.OrderdetailID Left Join products p on b.ProductID=p.ProductID Inner Join productdept d on p.ProductDeptID=d.ProductDeptID Inner Join productgroup g on d.ProductGroupID=g.ProductGroupID Where a.TransactionStatusID=2 And a.SaleDate >=" & DbUtils.FormatDate(StartDate) & " And a.SaleDate <=" & DbUtils.FormatDate(EndDate) & " And b.orderstaffid in (" & StrStaff & ")"
        If ProductLevelID <> -1 Then
            strSQL = strSQL & " And  a.ShopID=" & ProductLevelID
        End If
        ' Grouping by product as well as group, staff and shop gives one item row per product in
        ' each staff block. Amount, SalePrice and TotalPrice are summed over every matching order
        ' line.
        strSQL = strSQL & " Group by g.ProductGroupID,p.ProductID, b.orderstaffid,a.shopid"
        DtTempData = objDB.List(strSQL, objCnn)

        ' Returns sums per product group, staff and shop. These feed the "Total for" rows.
        strSQL = "Select a.ShopID,b.orderstaffid,a.TransactionID,a.ComputerID,a.SaleDate,g.ProductGroupID,g.ProductGroupName,sum(b.Amount) as Amount,sum(c.SalePrice) as SalePrice,sum(c.TotalRetailPrice) as TotalRetailPrice,sum(c.TotalPrice) as TotalPrice From ordertransaction a Inner Join orderdetail b on a.TransactionID=b.TransactionID And a.ComputerID=b.ComputerID Inner Join orderdiscountdetail c on b.TransactionID=c.TransactionID And c.ComputerID=b.ComputerID And c.OrderdetailID=b.OrderdetailID Left Join products p on b.ProductID=p.ProductID Inner Join productdept d on p.ProductDeptID=d.ProductDeptID Inner Join productgroup g on d.ProductGroupID=g.ProductGroupID Where a.TransactionStatusID=2 And a.SaleDate >=" & DbUtils.FormatDate(StartDate) & " And a.SaleDate <=" & DbUtils.FormatDate(EndDate) & " And b.orderstaffid in (" & StrStaff & ")"
        If ProductLevelID <> -1 Then
            strSQL = strSQL & " And  a.ShopID=" & ProductLevelID
        End If
        strSQL = strSQL & " Group by g.ProductGroupID,b.orderstaffid,a.ShopID Order by g.ProductGroupID"
        DtSumData = objDB.List(strSQL, objCnn)

        ' Returns sums per shop and staff. These are the denominators of every percentage and the
        ' source of the grand total row.
        strSQL = "Select a.ShopID,b.orderstaffid,a.TransactionID,a.ComputerID,a.SaleDate,sum(b.Amount) as Amount,sum(c.SalePrice) as SalePrice,sum(c.TotalRetailPrice) as TotalRetailPrice,sum(c.TotalPrice) as TotalPrice From ordertransaction a Inner Join orderdetail b on a.TransactionID=b.TransactionID And a.ComputerID=b.ComputerID Inner Join orderdiscountdetail c on b.TransactionID=c.TransactionID And c.ComputerID=b.ComputerID And c.OrderdetailID=b.OrderdetailID Left Join products p on b.ProductID=p.ProductID Inner Join productdept d on p.ProductDeptID=d.ProductDeptID  Inner Join productgroup g on d.ProductGroupID=g.ProductGroupID Where a.TransactionStatusID=2 And a.SaleDate >=" & DbUtils.FormatDate(StartDate) & " And a.SaleDate <=" & DbUtils.FormatDate(EndDate) & " And b.orderstaffid in (" & StrStaff & ")"
        If ProductLevelID <> -1 Then
            strSQL = strSQL & " And  a.ShopID=" & ProductLevelID
        End If
        ' This table has one row per staff member and shop. Every percentage below reads that row
        ' as RowProductOrderDetail(0).
        strSQL = strSQL & " Group by a.ShopID,b.orderstaffid"
        DtDataTopSheet = objDB.List(strSQL, objCnn)

        ' dtData is not cleared, and columns are added directly, so it must arrive without these
        ' nine columns. All of them are String.
        dtData.Columns.Add("ProductCode", System.Type.GetType("System.String"))
        dtData.Columns.Add("ProductName", System.Type.GetType("System.String"))
        dtData.Columns.Add("Qty", System.Type.GetType("System.String"))
        dtData.Columns.Add("PercentQty", System.Type.GetType("System.String"))
        dtData.Columns.Add("SubTotal", System.Type.GetType("System.String"))
        dtData.Columns.Add("PercentSubTotal", System.Type.GetType("System.String"))
        dtData.Columns.Add("Discount", System.Type.GetType("System.String"))
        dtData.Columns.Add("TotalSale", System.Type.GetType("System.String"))
        dtData.Columns.Add("PercentTotalSale", System.Type.GetType("System.String"))

        strExpression = ""
        strExpression2 = ""
        RowStaffHD = ""
        StaffIDNoSpace = ""
        ProductIDNoSpace = ""
        StrProductLevelIDNoSpace = ""
        vShopIDSh = ""
        SubGrandTotalAmount = 0
        GrandTotalAmount = 0

        ' Shops are visited in DtTempProduct order, and within each shop every staff member with
        ' access, so the output is grouped by shop first, then by staff.
        If DtTempProduct.Rows.Count > 0 Then
            For j As Integer = 0 To DtTempProduct.Rows.Count - 1

                strExpression = "ProductLevelID=" & DtTempProduct.Rows(j)("ProductLevelID")

                RowStaff = DtStaff.Select(strExpression)

                If RowStaff.GetUpperBound(0) >= 0 Then
                    For i As Integer = 0 To RowStaff.Length - 1

                        strExpression2 = "orderstaffid=" & RowStaff(i)("StaffID") & " And ShopID=" & DtTempProduct.Rows(j)("ProductLevelID")
                        RowProductHD = DtProductGroup.Select(strExpression2)
                        ' A staff member with no product groups sold in this shop gets no rows at
                        ' all, not even a header.
                        If RowProductHD.GetUpperBound(0) >= 0 Then

                            dr = dtData.NewRow
                            ' The header cell embeds an HTML <br> line break between the shop name
                            ' and the staff label.
                            dr("ProductCode") = "Location : " & DtTempProduct.Rows(j)("ProductLevelName") & "<br>StaffCode : " & RowStaff(i)("stafffullname")
                            ' As in the detail reports, ProductName "1" marks this as a text row.
                            dr("ProductName") = "1"
                            dr("Qty") = ""
                            dr("PercentQty") = ""
                            dr("SubTotal") = ""
                            dr("PercentSubTotal") = ""
                            dr("Discount") = ""
                            dr("TotalSale") = ""
                            dr("PercentTotalSale") = ""
                            dtData.Rows.Add(dr)

                            For z As Integer = 0 To RowProductHD.Length - 1
                                dr = dtData.NewRow
                                dr("ProductCode") = RowProductHD(z)("ProductGroupName")
                                dr("ProductName") = "1"
                                dr("Qty") = ""
                                dr("PercentQty") = ""
                                dr("SubTotal") = ""
                                dr("PercentSubTotal") = ""
                                dr("Discount") = ""
                                dr("TotalSale") = ""
                                dr("PercentTotalSale") = ""
                                dtData.Rows.Add(dr)

                                TotalAmount = 0
                                TotalPriceProduct = 0
                                TotalSale = 0
                                TotalTotalAmount = 0
                                Amount = 0
                                Discount = 0

                                strExpression = "ProductGroupID=" & RowProductHD(z)("ProductGroupID") & " And orderstaffid=" & RowStaff(i)("StaffID") & " And ShopID=" & DtTempProduct.Rows(j)("ProductLevelID")
                                RowProduct = DtTempData.Select(strExpression)
                                ' DtProductGroup has no join to orderdiscountdetail, but
                                ' DtTempData does. A group can therefore have a heading but no
                                ' product rows; in that case neither items nor a "Total for" row
                                ' follow the heading.
                                If RowProduct.GetUpperBound(0) >= 0 Then
                                    For vProduct As Integer = 0 To RowProduct.Length - 1
                                        ' The totals are reset again for each product, so each
                                        ' product row's percentages use only that product's own
                                        ' values.
                                        TotalAmount = 0
                                        TotalPriceProduct = 0
                                        TotalSale = 0
                                        TotalTotalAmount = 0
                                        Amount = 0
                                        Discount = 0

                                        dr = dtData.NewRow
                                        dr("ProductCode") = RowProduct(vProduct)("ProductCode")
                                        dr("ProductName") = RowProduct(vProduct)("ProductName")
                                        dr("Qty") = Format(RowProduct(vProduct)("Amount"), "#,##0")
                                        TotalAmount = RowProduct(vProduct)("Amount")
                                        strExpression2 = "orderstaffid=" & RowStaff(i)("StaffID") & " And ShopID=" & DtTempProduct.Rows(j)("ProductLevelID")
                                        ' The staff-and-shop top-sheet row is looked up again for
                                        ' each product. The same row serves every percentage in
                                        ' this staff block.
                                        RowProductOrderDetail = DtDataTopSheet.Select(strExpression2)
                                        ' PercentQty is 100 × product quantity / the staff's
                                        ' quantity in the shop from the top sheet; for example, 12
                                        ' of 48 gives 25.00.
                                        dr("PercentQty") = Format(100 * TotalAmount / RowProductOrderDetail(0)("Amount"), "#,##0.00")
                                        dr("SubTotal") = Format(RowProduct(vProduct)("TotalPrice"), "#,##0.00")
                                        TotalPriceProduct = RowProduct(vProduct)("TotalPrice")
                                        ' For example, a product TotalPrice of 150.00 against the
                                        ' staff's 600.00 gives PercentSubTotal 25.00.
                                        dr("PercentSubTotal") = Format(100 * TotalPriceProduct / RowProductOrderDetail(0)("TotalPrice"), "#,##0.00")
                                        ' Discount is TotalPrice minus SalePrice, so 150.00 −
                                        ' 135.00 shows 15.00.
                                        dr("Discount") = Format(RowProduct(vProduct)("TotalPrice") - RowProduct(vProduct)("SalePrice"), "#,##0.00")
                                        dr("TotalSale") = Format(RowProduct(vProduct)("SalePrice"), "#,##0.00")
                                        TotalTotalAmount = RowProduct(vProduct)("SalePrice")
                                        ' PercentTotalSale divides the product's SalePrice by the
                                        ' staff's SalePrice from the top sheet. For example,
                                        ' 90.00 over 400.00 gives 22.50.
                                        dr("PercentTotalSale") = Format(100 * TotalTotalAmount / RowProductOrderDetail(0)("SalePrice"), "#,##0.00")
                                        dtData.Rows.Add(dr)

                                    Next

                                    dr = dtData.NewRow
                                    dr("ProductCode") = "-"
                                    ' The group total row has "-" in ProductCode and "Total for"
                                    ' plus the group name in ProductName.
                                    dr("ProductName") = "Total for " & RowProductHD(z)("ProductGroupName")

                                    strExpression = "ProductGroupID=" & RowProductHD(z)("ProductGroupID") & " And orderstaffid=" & RowStaff(i)("StaffID") & " And ShopId=" & DtTempProduct.Rows(j)("ProductLevelID")
                                    ' DtSumData sums the same joined lines by group, so its
                                    ' figures equal the sum of the product rows above.
                                    RowProduct = DtSumData.Select(strExpression)

                                    ' When DtSumData has no row for the group, the total row shows
                                    ' zeros instead of dividing.
                                    If RowProduct.GetUpperBound(0) >= 0 Then
                                        dr("Qty") = Format(RowProduct(0)("Amount"), "#,##0")
                                        Amount = RowProduct(0)("Amount")
                                    Else
                                        dr("Qty") = "0"
                                        Amount = 0
                                    End If

                                    strExpression2 = "orderstaffid=" & RowStaff(i)("StaffID") & " And ShopID=" & DtTempProduct.Rows(j)("ProductLevelID")
                                    RowProductOrderDetail = DtDataTopSheet.Select(strExpression2)

                                    If RowProduct.GetUpperBound(0) >= 0 Then
                                        ' For example, a group quantity of 30 against the staff's
                                        ' 120 gives PercentQty 25.00.
                                        dr("PercentQty") = Format(100 * Amount / RowProductOrderDetail(0)("Amount"), "#,##0.00")
                                    Else
                                        dr("PercentQty") = "0.00"
                                    End If

                                    If RowProduct.GetUpperBound(0) >= 0 Then
                                        dr("SubTotal") = Format(RowProduct(0)("TotalPrice"), "#,##0.00")
                                        TotalPriceProduct = RowProduct(0)("TotalPrice")
                                    Else
                                        dr("SubTotal") = "0.00"
                                        TotalPriceProduct = 0
                                    End If

                                    If RowProduct.GetUpperBound(0) >= 0 Then
                                        dr("PercentSubTotal") = Format(100 * TotalPriceProduct / RowProductOrderDetail(0)("TotalPrice"), "#,##0.00")
                                    Else
                                        dr("PercentSubTotal") = "0.00"
                                    End If

                                    If RowProduct.GetUpperBound(0) >= 0 Then
                                        dr("Discount") = Format(RowProduct(0)("TotalPrice") - RowProduct(0)("SalePrice"), "#,##0.00")
                                    Else
                                        dr("Discount") = "0.00"
                                    End If

                                    If RowProduct.GetUpperBound(0) >= 0 Then
                                        dr("TotalSale") = Format(RowProduct(0)("SalePrice"), "#,##0.00")
                                        TotalSale = RowProduct(0)("SalePrice")
                                    Else
                                        dr("TotalSale") = "0.00"
                                        TotalSale = 0
                                    End If

                                    If RowProduct.GetUpperBound(0) >= 0 Then
                                        dr("PercentTotalSale") = Format(100 * TotalSale / RowProductOrderDetail(0)("SalePrice"), "#,##0.00")
                                    Else
                                        dr("PercentTotalSale") = "0.00"
                                    End If
                                    dtData.Rows.Add(dr)

                                End If
                            Next
                            SubGrandTotalAmount = 0
                            GrandTotalAmount = 0
                            strExpression = "orderstaffid=" & RowStaff(i)("StaffID") & " And ShopID=" & DtTempProduct.Rows(j)("ProductLevelID")
                            ' The grand total row is written for every staff block that had a
                            ' group heading. It reads the staff's shop totals from DtDataTopSheet.
                            RowProduct = DtDataTopSheet.Select(strExpression)

                            dr = dtData.NewRow
                            dr("ProductCode") = "-"
                            ' The label text "Grand ToTal" is written as it stands.
                            dr("ProductName") = "Grand ToTal"

                            If RowProduct.GetUpperBound(0) >= 0 Then
                                dr("Qty") = Format(RowProduct(0)("Amount"), "#,##0")
                            Else
                                dr("Qty") = "0"
                            End If

                            ' The grand total percentages are the fixed text "100%" and are not
                            ' computed.
                            dr("PercentQty") = "100%"

                            If RowProduct.GetUpperBound(0) >= 0 Then
                                dr("SubTotal") = Format(RowProduct(0)("TotalPrice"), "#,##0.00")
                            Else
                                dr("SubTotal") = "0.00"
                            End If

                            dr("PercentSubTotal") = "100%"

                            If RowProduct.GetUpperBound(0) >= 0 Then
                                ' Discount on the grand total is the staff's TotalPrice minus
                                ' SalePrice from the top sheet.
                                dr("Discount") = Format(RowProduct(0)("TotalPrice") - RowProduct(0)("SalePrice"), "#,##0.00")
                            Else
                                dr("Discount") = "0.00"
                            End If

                            If RowProduct.GetUpperBound(0) >= 0 Then
                                dr("TotalSale") = Format(RowProduct(0)("SalePrice"), "#,##0.00")
                            Else
                                dr("TotalSale") = "0.00"
                            End If

                            dr("PercentTotalSale") = "100%"

                            dtData.Rows.Add(dr)

                        End If
                    Next

                End If

            Next

        End If


        ' When nothing was found, a single blank row is returned so the page always has a row to
        ' bind.
        If dtData.Rows.Count <= 0 Then
            dr = dtData.NewRow
            dr("ProductCode") = ""
            dr("ProductName") = ""
            dr("Qty") = ""
            dr("PercentQty") = ""
            dr("SubTotal") = ""
            dr("PercentSubTotal") = ""
            dr("Discount") = ""
            dr("TotalSale") = ""
            dr("PercentTotalSale") = ""
            dtData.Rows.Add(dr)

        End If

        ' The same dtData object the caller passed is returned.
        Return dtData
    End Function

    ''' <summary>
    ''' For each shop and staff member, lists each receipted transaction (receiptid not 0) with
    ''' customers, sales per customer (KPI), amount and share of shop sales. Each staff block ends
    ''' with a sub total and each shop with a grand total.
    ''' </summary>
    Public Function GetReportbyBillAndReceipt(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal ProductlevelID As Integer, ByVal Staffid As String, ByVal StartDate As Date, ByVal EndDate As Date, ByRef dtData As DataTable) As DataTable

        Dim DtTempProduct As New DataTable
        Dim DtTempRole As New DataTable
        Dim DtStaff As DataTable
        Dim DtTempReceiptID As DataTable
        Dim DtTempData As DataTable
        Dim DtSumData As DataTable
        Dim DtSumDataTopSheet As DataTable
        Dim strProductLevel As String = ""
        Dim strStaffRole As String = ""
        Dim strStaff As String = ""


        Dim strSQL As String
        Dim strExpression As String
        Dim strExpression2 As String
        Dim strSQL1 As String


        Dim RowStaff() As DataRow
        Dim dr As DataRow
        Dim RowProduct() As DataRow
        Dim RowProductOrderDetail() As DataRow
        Dim RowProductSum() As DataRow
        Dim RowTransactionID() As DataRow


        Dim vTotalSale2 As Double
        Dim vTotalSale As Double
        Dim vTotalCustomer As Double
        Dim vTotalCustomer2 As Double
        Dim vReceiptNo As String
        Dim vReceiptNoDisplay As String
        Dim vLocationName As String
        Dim vLocationNameSh As String
        Dim strReceiptLink As String

        Dim receiptid As String
        Dim receiptyear As String
        Dim receiptmonth As String

        ' The shop list is built as in GetReportByStaff: -1 keeps every shop with productlevelid
        ' above 1, and any other value narrows the list to one shop.
        strSQL = "Select * From ProductLevel Where deleted=0 And Isshop=1 and productlevelid >1"

        If Not ProductlevelID = -1 Then

            strSQL = strSQL & " and Productlevelid=" & ProductlevelID

        End If

        DtTempProduct = objDB.List(strSQL, objCnn)
        For i As Integer = 0 To DtTempProduct.Rows.Count - 1

            If strProductLevel = "" Then

                strProductLevel = DtTempProduct.Rows(i)("Productlevelid")

            Else

                strProductLevel &= "," & DtTempProduct.Rows(i)("Productlevelid")

            End If

        Next
        ' With no shop, the NULL list makes every later IN clause match nothing.
        If strProductLevel = "" Then strProductLevel = "NULL"

        ' Get Staff Role
        strSQL = "Select a.StaffRoleID,a.StaffRoleName From Staffrole a,StaffAccess b,ProductLevel c " & _
                 "Where a.StaffRoleID = b.StaffRoleID And b.ProductLevelID = c.ProductLevelID And a.Deleted=0 And c.ProductLevelID in (" & strProductLevel & ")"
        strSQL = strSQL & " Group By a.StaffRoleID,a.StaffRoleName"

        DtTempRole = objDB.List(strSQL, objCnn)
        For i As Integer = 0 To DtTempRole.Rows.Count - 1
            If strStaffRole = "" Then
                strStaffRole = DtTempRole.Rows(i)("StaffRoleID")
            Else
                strStaffRole &= "," & DtTempRole.Rows(i)("StaffRoleID")
            End If
        Next
        If strStaffRole = "" Then strStaffRole = "NULL"

        ' Get StaffID

        strSQL = "Select c.ProductLevelID,s.StaffID,s.StaffCode,s.StaffFirstName,s.StaffLastName,concat(s.staffcode,':',s.stafffirstname,' ',s.stafflastname)as stafffullname From Staffrole a,StaffAccess b,ProductLevel c, Staffs s " & _
                 "Where a.StaffRoleID = b.StaffRoleID And b.ProductLevelID = c.ProductLevelID And a.StaffRoleID=s.StaffRoleID And a.Deleted=0 And s.Deleted=0 And a.StaffRoleID in(" & strStaffRole & ") And c.ProductlevelID in(" & strProductLevel & ")" & _
                 " Group By s.StaffID,c.ProductLevelID"

        DtStaff = objDB.List(strSQL, objCnn)
        For i As Integer = 0 To DtStaff.Rows.Count - 1
            If strStaff = "" Then
                strStaff = DtStaff.Rows(i)("staffid")
            Else
                strStaff &= "," & DtStaff.Rows(i)("staffid")
            End If
        Next
        If strStaff = "" Then strStaff = "NULL"

        ' Returns receipt year, month and id per transaction. Document types are matched on the
        ' closing computer and limited to langid 2 and shopid 0.
        strSQL = "select b.documenttypeheader,a.receiptyear,a.receiptmonth,a.receiptid, a.transactionid,a.computerid from OrderTransaction a, Documenttype b where a.DocType = b.DocumentTypeID And a.CloseComputerID = b.ComputerID and b.langid=2 and b.shopid=0 and a.SaleDate >=" & DbUtils.FormatDate(StartDate) & " and a.SaleDate <=" & DbUtils.FormatDate(EndDate) & " and a.receiptid<>0"
        ' DtTempReceiptID is not limited by shop or staff. It serves only as a lookup from
        ' TransactionID and ComputerID to receipt year, month and id. A transaction without a
        ' matching Documenttype row gets an empty receipt label.
        DtTempReceiptID = objDB.List(strSQL, objCnn)
        ' Returns one row per shop, transaction and ordering staff member. An order taken by two
        ' staff members gives two rows, each carrying the full NoCustomer.
        strSQL = "select a.shopid,b.orderstaffid,a.transactionid,a.computerid,a.nocustomer,sum(b.amount)as amount,sum(c.saleprice)as saleprice,sum(c.totalretailprice)as totalretailprice,sum(c.totalprice)as totalprice" & _
                 " from ordertransaction a,orderdetail b,orderdiscountdetail c" & _
                 " where a.transactionid = b.transactionid And a.computerid = b.computerid and b.transactionid=c.transactionid and b.computerid=c.computerid and b.orderdetailid=c.orderdetailid and a.receiptid<>0 and a.SaleDate >=" & DbUtils.FormatDate(StartDate) & " and a.SaleDate <=" & DbUtils.FormatDate(EndDate) & " and b.orderstaffid in(" & strStaff & ")"

        If Not ProductlevelID = -1 Then

            strSQL = strSQL & " And a.shopid=" & ProductlevelID

        End If

        ' Grouping by shop, transaction, computer and staff puts the transaction's line sums under
        ' each staff member who ordered on it. ORDER BY shop and staff keeps each staff block's
        ' transactions together.
        strSQL = strSQL & " group by a.shopid,a.transactionid,a.computerid,b.orderstaffid order by a.shopid,b.orderstaffid"

        DtTempData = objDB.List(strSQL, objCnn)

        strSQL = "select a.shopid,b.orderstaffid,sum(b.amount)as amount,sum(c.saleprice)as saleprice,sum(c.totalretailprice)as totalretailprice,sum(c.totalprice)as totalprice" & _
                 " from ordertransaction a,orderdetail b,orderdiscountdetail c" & _
                 " where a.transactionid = b.transactionid And a.computerid = b.computerid and b.transactionid=c.transactionid and b.computerid=c.computerid and b.orderdetailid=c.orderdetailid and a.receiptid<>0 and a.SaleDate >=" & DbUtils.FormatDate(StartDate) & " and a.SaleDate <=" & DbUtils.FormatDate(EndDate) & " and b.orderstaffid in(" & strStaff & ")"

        If Not ProductlevelID = -1 Then

            strSQL = strSQL & " And a.shopid=" & ProductlevelID

        End If

        ' DtSumData has one row per shop and staff and supplies the Amount and Percent of each Sub
        ' Total row.
        strSQL = strSQL & " group by a.shopid,b.orderstaffid order by a.shopid,b.orderstaffid"

        DtSumData = objDB.List(strSQL, objCnn)

        strSQL = "select a.shopid,sum(b.amount)as amount,sum(c.saleprice)as saleprice,sum(c.totalretailprice)as totalretailprice,sum(c.totalprice)as totalprice" & _
                 " from ordertransaction a,orderdetail b,orderdiscountdetail c" & _
                 " where a.transactionid = b.transactionid And a.computerid = b.computerid and b.transactionid=c.transactionid and b.computerid=c.computerid and b.orderdetailid=c.orderdetailid and a.receiptid<>0 and a.SaleDate >=" & DbUtils.FormatDate(StartDate) & " and a.SaleDate <=" & DbUtils.FormatDate(EndDate) & " and b.orderstaffid in(" & strStaff & ")"
        If Not ProductlevelID = -1 Then

            strSQL = strSQL & " And a.shopid=" & ProductlevelID

        End If

        ' DtSumDataTopSheet has one row per shop. Its SalePrice is the denominator of every
        ' Percent in that shop.
        strSQL = strSQL & " group by a.shopid order by a.shopid"

        DtSumDataTopSheet = objDB.List(strSQL, objCnn)

        strExpression = ""
        strExpression2 = ""
        strSQL1 = ""

        ' dtData must arrive without these six columns, because they are added without clearing.
        dtData.Columns.Add("Location", System.Type.GetType("System.String"))
        dtData.Columns.Add("ReceiptNo", System.Type.GetType("System.String"))
        dtData.Columns.Add("Customer", System.Type.GetType("System.String"))
        dtData.Columns.Add("KPI", System.Type.GetType("System.String"))
        dtData.Columns.Add("Amount", System.Type.GetType("System.String"))
        dtData.Columns.Add("Percent", System.Type.GetType("System.String"))

        vReceiptNo = ""
        receiptmonth = ""
        receiptyear = ""
        vTotalSale2 = 0
        vTotalSale = 0
        vTotalCustomer2 = 0
        vTotalCustomer = 0
        vLocationName = ""
        vLocationNameSh = ""
        strReceiptLink = ""
        vReceiptNoDisplay = ""

        If DtTempProduct.Rows.Count > 0 Then
            For j As Integer = 0 To DtTempProduct.Rows.Count - 1

                ' Shop totals restart for each shop.
                vTotalCustomer = 0
                vTotalSale = 0
                strExpression = "ProductLevelID=" & DtTempProduct.Rows(j)("ProductLevelID")

                RowStaff = DtStaff.Select(strExpression)

                If RowStaff.GetUpperBound(0) >= 0 Then
                    For i As Integer = 0 To RowStaff.Length - 1
                        ' The staff sub totals and the shop-name marker restart for each staff
                        ' member.
                        vTotalSale2 = 0
                        vTotalCustomer2 = 0
                        vLocationName = ""
                        vLocationNameSh = ""
                        strExpression2 = "OrderStaffID=" & RowStaff(i)("StaffID") & " And ShopID=" & DtTempProduct.Rows(j)("ProductLevelID")
                        RowProduct = DtTempData.Select(strExpression2)
                        ' A staff member with no receipted transactions in the shop is skipped
                        ' entirely, with no header and no Sub Total row.
                        If RowProduct.GetUpperBound(0) >= 0 Then
                            dr = dtData.NewRow

                            dr("Location") = "StaffCode : " & RowStaff(i)("StaffFullName")
                            ' The staff header puts "-" in ReceiptNo, while the summary rows below
                            ' put "-" in Location.
                            dr("ReceiptNo") = "-"
                            dr("Customer") = ""
                            dr("KPI") = ""
                            dr("Amount") = ""
                            dr("Percent") = ""

                            dtData.Rows.Add(dr)

                            For c As Integer = 0 To RowProduct.Length - 1

                                dr = dtData.NewRow

                                vLocationName = DtTempProduct.Rows(j)("ProductLevelName")

                                ' vLocationNameSh is reset for each staff member, so the shop name
                                ' appears on the first line of each staff block.
                                If Not (vLocationNameSh = vLocationName) Then

                                    dr("Location") = DtTempProduct.Rows(j)("ProductLevelName")

                                    vLocationNameSh = vLocationName

                                Else

                                    dr("Location") = ""

                                End If

                                strSQL1 = "transactionid=" & RowProduct(c)("transactionid") & " And computerid=" & RowProduct(c)("computerid")
                                RowTransactionID = DtTempReceiptID.Select(strSQL1)

                                If RowTransactionID.GetUpperBound(0) >= 0 Then
                                    receiptid = Convert.ToString(RowTransactionID(0)("ReceiptID"))
                                    ' PadLeft widens the id to six digits, so 125 becomes
                                    ' "000125". A longer id is kept whole.
                                    vReceiptNo = receiptid.PadLeft(6, "0")
                                Else
                                    vReceiptNo = ""
                                End If


                                If RowTransactionID.GetUpperBound(0) >= 0 Then
                                    receiptid = Convert.ToString(RowTransactionID(0)("ReceiptMonth"))
                                    receiptmonth = receiptid.PadLeft(2, "0")
                                Else
                                    receiptmonth = ""
                                End If

                                If RowTransactionID.GetUpperBound(0) >= 0 Then
                                    receiptyear = RowTransactionID(0)("ReceiptYear")
                                Else
                                    receiptyear = ""
                                End If

                                ' The label is the two-digit month, ReceiptYear as stored, "/" and
                                ' the six-digit id. For example, month 3, year 2024 and id 125
                                ' give "032024/000125".
                                vReceiptNoDisplay = receiptmonth & receiptyear & "/" & vReceiptNo

                                ' The link passes TransactionID, ComputerID and the row's
                                ' OrderStaffID to the staff sale detail page.
                                strReceiptLink = "<a href=""JavaScript: newWindow = window.open( '../Reports/SaleReportByStaff_Viewdetail.aspx?" & "TransactionID=" & RowProduct(c)("TransactionID") & "&ComputerID=" & RowProduct(c)("ComputerID") & "&StaffID=" & RowProduct(c)("OrderStaffID") & "', '', 'width=900,height=700,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">" & vReceiptNoDisplay & "</a>"
                                dr("ReceiptNo") = strReceiptLink
                                ' NoCustomer is written unformatted. A transaction shared by two
                                ' staff members counts its customers in both staff blocks, and
                                ' therefore twice in the shop's customer total at the Grand Total.
                                dr("Customer") = (RowProduct(c)("NoCustomer"))
                                vTotalCustomer2 += (RowProduct(c)("NoCustomer"))
                                ' KPI is SalePrice / NoCustomer. For example, 1,200.00 for 4
                                ' customers gives 300.00.
                                dr("KPI") = Format((RowProduct(c)("SalePrice") / (RowProduct(c)("NoCustomer"))), "#,##0.00")
                                ' The sub total KPI divides the staff's sales by the staff's
                                ' customers. For example, 300.00 for 1 customer and 400.00 for 2
                                ' customers give 700.00 / 3 = 233.33.
                                vTotalSale2 += RowProduct(c)("SalePrice")
                                dr("Amount") = Format((RowProduct(c)("SalePrice")), "#,##0.00")
                                strExpression = "ShopID=" & DtTempProduct.Rows(j)("ProductLevelID")
                                ' The shop's top-sheet row is looked up again for every
                                ' transaction. The same row is used for the Sub Total and Grand
                                ' Total percentages.
                                RowProductOrderDetail = DtSumDataTopSheet.Select(strExpression)
                                ' Percent is the transaction's SalePrice over the shop's SalePrice
                                ' from DtSumDataTopSheet. For example, 300.00 of 6,000.00 gives
                                ' 5.00.
                                dr("Percent") = Format((100 * (RowProduct(c)("SalePrice")) / (RowProductOrderDetail(0)("SalePrice"))), "#,##0.00")
                                dtData.Rows.Add(dr)

                            Next

                            strExpression = "OrderStaffID=" & RowStaff(i)("StaffID") & " And ShopID=" & DtTempProduct.Rows(j)("ProductLevelID")
                            RowProductSum = DtSumData.Select(strExpression)
                            If RowProductSum.GetUpperBound(0) >= 0 Then
                                dr = dtData.NewRow
                                dr("Location") = "-"
                                dr("ReceiptNo") = "Sub Total"
                                dr("Customer") = (vTotalCustomer2)
                                ' The staff figures are added into the shop totals used by the
                                ' grand total row.
                                vTotalCustomer += vTotalCustomer2
                                dr("KPI") = Format((vTotalSale2 / vTotalCustomer2), "#,##0.00")
                                vTotalSale += vTotalSale2
                                ' Amount comes from DtSumData, while KPI uses the running
                                ' vTotalSale2. Both sum the same SalePrice values for this staff
                                ' member and shop.
                                dr("Amount") = Format((RowProductSum(0)("SalePrice")), "#,##0.00")
                                strExpression = "ShopID=" & DtTempProduct.Rows(j)("ProductLevelID")
                                RowProductOrderDetail = DtSumDataTopSheet.Select(strExpression)
                                ' For example, a staff total of 1,500.00 in a shop total of
                                ' 6,000.00 gives 25.00.
                                dr("Percent") = Format((100 * (RowProductSum(0)("SalePrice")) / (RowProductOrderDetail(0)("SalePrice"))), "#,##0.00")
                                dtData.Rows.Add(dr)
                            End If

                        End If

                    Next

                    ' The count covers rows from every shop so far, not only this one. Once an
                    ' earlier shop has written rows, a later shop gets a Grand Total row whenever
                    ' DtSumDataTopSheet has a row for it, even if none of its staff wrote a block.
                    If dtData.Rows.Count > 0 Then

                        strExpression = "ShopID=" & DtTempProduct.Rows(j)("ProductLevelID")
                        RowProductOrderDetail = DtSumDataTopSheet.Select(strExpression)

                        If RowProductOrderDetail.GetUpperBound(0) >= 0 Then
                            dr = dtData.NewRow
                            dr("Location") = "-"
                            dr("ReceiptNo") = "Grand Total"
                            dr("Customer") = (vTotalCustomer)
                            ' The shop KPI divides the summed staff sales by the summed staff
                            ' customers, so 6,000.00 over 20 gives 300.00.
                            dr("KPI") = Format((vTotalSale / vTotalCustomer), "#,##0.00")
                            dr("Amount") = Format((RowProductOrderDetail(0)("SalePrice")), "#,##0.00")
                            ' The shop total is divided by itself, so any non-zero total reads
                            ' 100.00.
                            dr("Percent") = Format(100 * (RowProductOrderDetail(0)("SalePrice")) / (RowProductOrderDetail(0)("SalePrice")), "#,##0.00")

                            dtData.Rows.Add(dr)

                        End If

                    End If

                End If

            Next

        End If

        ' When no shop produced rows, one placeholder row is returned, with "-" in ReceiptNo like
        ' the staff headers.
        If dtData.Rows.Count <= 0 Then

            dr = dtData.NewRow
            dr("Location") = ""
            dr("ReceiptNo") = "-"
            dr("Customer") = ""
            dr("KPI") = ""
            dr("Amount") = ""
            dr("Percent") = ""
            dtData.Rows.Add(dr)

        End If

        Return dtData

    End Function

    ''' <summary>
    ''' Lists the lines of one transaction that one staff member ordered, for TransactionStatusID 2
    ''' only. The inner join to products drops lines without a product row.
    ''' </summary>
    Public Function ListRecordOrderDetailByStaff(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer, ByVal StaffID As Integer, ByRef dtResult As DataTable) As DataTable

        ' This overload filters on StaffID; the overload without that parameter lists every staff
        ' member's lines. Clear removes rows only, so dtResult must arrive without these seven
        ' columns.
        dtResult.Clear()
        dtResult.Columns.Add("ProductCode", System.Type.GetType("System.String"))
        dtResult.Columns.Add("ProductName", System.Type.GetType("System.String"))
        dtResult.Columns.Add("UnitPrice", System.Type.GetType("System.String"))
        dtResult.Columns.Add("Qty", System.Type.GetType("System.String"))
        dtResult.Columns.Add("SubTotal", System.Type.GetType("System.String"))
        dtResult.Columns.Add("Discount", System.Type.GetType("System.String"))
        dtResult.Columns.Add("Total", System.Type.GetType("System.String"))

        Dim dr As DataRow
        Dim DtData As New DataTable
        Dim SQLstr As String
        Dim ReceiptNumber As String
        Dim strMonth As String
        Dim strID As String
        Dim strYear As String
        Dim vReceiptNoDisplay As String
        Dim strReceiptNoSh As String
        Dim strReceiptNoSh1 As String
        Dim TotalAmount, TotalPriceProduct, TotalDiscount, TotalSale As Double

        ' Orderdiscountdetail, products and staffs are joined with implicit inner joins, so a line
        ' is listed only when it has a discount detail row, a product row and an ordering staff
        ' row. There is no ORDER BY.
        SQLstr = "select a.transactionid,a.computerid,a.receiptyear,a.receiptmonth,a.receiptid," &
            "a.saledate,d.productid,d.productcode,d.productname,e.staffid,e.staffcode,e.stafffirstname," &
            "e.stafflastname,b.amount, b.price, c.saleprice, c.totalretailprice, c.totalprice " &
            "from ordertransaction a,orderdetail b,orderdiscountdetail c,products d,staffs e " &
            "where a.transactionid = b.transactionid And a.computerid = b.computerid " &
            "And a.transactionstatusid = 2 and b.transactionid=c.transactionid " &
            "and b.computerid=c.computerid and b.orderdetailid=c.orderdetailid " &
            "and b.productid=d.productid and b.orderstaffid=e.staffid " &
            "and e.staffid=" & StaffID & " and a.transactionid=" & TransactionID & " and a.computerid=" & ComputerID

        DtData = objDB.List(SQLstr, objCnn)
        ReceiptNumber = ""
        strMonth = ""
        vReceiptNoDisplay = ""
        strID = ""
        TotalAmount = 0
        TotalSale = 0
        TotalPriceProduct = 0
        TotalDiscount = 0
        strReceiptNoSh = ""
        strReceiptNoSh1 = ""

        If DtData.Rows.Count > 0 Then

            For i As Integer = 0 To DtData.Rows.Count - 1
                ' Receipt fields are read on every line, but they come from ordertransaction, so
                ' all lines of the one transaction build the same label.
                strID = Convert.ToString(DtData.Rows(i)("ReceiptID"))
                ReceiptNumber = strID.PadLeft(6, "0")
                strID = Convert.ToString(DtData.Rows(i)("ReceiptMonth"))
                strMonth = strID.PadLeft(2, "0")
                strYear = DtData.Rows(i)("ReceiptYear")
                ' For example, month 11 and id 7 give "11", then ReceiptYear as stored, then
                ' "/000007".
                vReceiptNoDisplay = strMonth & strYear & "/" & ReceiptNumber
                strReceiptNoSh1 = vReceiptNoDisplay
                ' A "Receipt No" header is written only when the label changes. Within one
                ' transaction it appears once.
                If Not (strReceiptNoSh = strReceiptNoSh1) Then

                    dr = dtResult.NewRow
                    dr("ProductCode") = "Receipt No : " & vReceiptNoDisplay
                    dr("ProductName") = "1"
                    dr("UnitPrice") = ""
                    dr("Qty") = ""
                    dr("SubTotal") = ""
                    dr("Discount") = ""
                    dr("Total") = ""
                    dtResult.Rows.Add(dr)

                    strReceiptNoSh = strReceiptNoSh1

                End If

                dr = dtResult.NewRow
                dr("ProductCode") = DtData.Rows(i)("ProductCode")
                dr("ProductName") = DtData.Rows(i)("ProductName")
                ' UnitPrice comes from orderdetail's Price, while SubTotal, Discount and Total
                ' come from the discount detail.
                dr("UnitPrice") = Format(DtData.Rows(i)("Price"), "#,##0.00")
                dr("Qty") = Format(DtData.Rows(i)("Amount"), "#,##0")
                TotalAmount = TotalAmount + (DtData.Rows(i)("Amount"))
                dr("SubTotal") = Format(DtData.Rows(i)("TotalPrice"), "#,##0.00")
                TotalPriceProduct = TotalPriceProduct + (DtData.Rows(i)("TotalPrice"))
                dr("Discount") = Format(DtData.Rows(i)("TotalPrice") - DtData.Rows(i)("SalePrice"), "#,##0.00")
                TotalDiscount = TotalDiscount + (DtData.Rows(i)("TotalPrice") - DtData.Rows(i)("SalePrice"))
                dr("Total") = Format(DtData.Rows(i)("SalePrice"), "#,##0.00")
                TotalSale = TotalSale + (DtData.Rows(i)("SalePrice"))
                dtResult.Rows.Add(dr)
            Next

            ' For example, lines with TotalPrice 200.00 and 80.00 and SalePrice 180.00 and 80.00
            ' give a Summary of SubTotal 280.00, Discount 20.00 and Total 260.00.
            dr = dtResult.NewRow
            dr("ProductCode") = ""
            dr("ProductName") = "2"
            dr("UnitPrice") = "Summary"
            dr("Qty") = Format(TotalAmount, "#,##0")
            dr("SubTotal") = Format(TotalPriceProduct, "#,##0.00")
            dr("Discount") = Format(TotalDiscount, "#,##0.00")
            dr("Total") = Format(TotalSale, "#,##0.00")
            dtResult.Rows.Add(dr)

            dr = dtResult.NewRow
            ' "Received By" names the staff on the first line. Here every line belongs to StaffID.
            dr("ProductCode") = "Received By : " & DtData.Rows(0)("StaffFirstName") & "  " & DtData.Rows(0)("StaffLastName")
            dr("ProductName") = "1"
            dr("UnitPrice") = ""
            dr("Qty") = ""
            dr("SubTotal") = ""
            dr("Discount") = ""
            dr("Total") = ""
            dtResult.Rows.Add(dr)

        Else

            ' When there are no lines, a single summary-coded row with empty cells is returned.
            dr = dtResult.NewRow
            dr("ProductCode") = ""
            dr("ProductName") = "2"
            dr("UnitPrice") = ""
            dr("Qty") = ""
            dr("SubTotal") = ""
            dr("Discount") = ""
            dr("Total") = ""
            dtResult.Rows.Add(dr)

        End If
        Return dtResult
    End Function

    ''' <summary>
    ''' Lists every staff member's lines of one transaction, with no status filter. "Received By"
    ''' names only the staff on the first line, even when several staff members ordered.
    ''' </summary>
    Public Function ListRecordOrderDetailByStaff(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer, ByRef dtResult As DataTable) As DataTable

        ' This overload has no StaffID parameter and no transactionstatusid condition, so it lists
        ' every ordered line of the transaction whatever the staff or status. Visual Basic picks
        ' it by the shorter argument list.
        dtResult.Clear()
        dtResult.Columns.Add("ProductCode", System.Type.GetType("System.String"))
        dtResult.Columns.Add("ProductName", System.Type.GetType("System.String"))
        dtResult.Columns.Add("UnitPrice", System.Type.GetType("System.String"))
        dtResult.Columns.Add("Qty", System.Type.GetType("System.String"))
        dtResult.Columns.Add("SubTotal", System.Type.GetType("System.String"))
        dtResult.Columns.Add("Discount", System.Type.GetType("System.String"))
        dtResult.Columns.Add("Total", System.Type.GetType("System.String"))

        Dim dr As DataRow
        Dim DtData As New DataTable
        Dim SQLstr As String
        Dim ReceiptNumber As String
        Dim strMonth As String
        Dim strID As String
        Dim strYear As String
        Dim vReceiptNoDisplay As String
        Dim strReceiptNoSh As String
        Dim strReceiptNoSh1 As String
        Dim TotalAmount, TotalPriceProduct, TotalDiscount, TotalSale As Double

        ' The joins are otherwise the same as in the StaffID overload: lines without a discount
        ' detail, product or staff row are left out.
        SQLstr = "select a.transactionid,a.computerid,a.receiptyear,a.receiptmonth,a.receiptid," & _
            "a.saledate,d.productid,d.productcode,d.productname,e.staffid,e.staffcode,e.stafffirstname," & _
            "e.stafflastname,b.amount, b.price, c.saleprice, c.totalretailprice, c.totalprice " & _
            "from ordertransaction a,orderdetail b,orderdiscountdetail c,products d,staffs e " & _
            "where a.transactionid = b.transactionid And a.computerid = b.computerid " & _
            "and b.transactionid=c.transactionid " & _
            "and b.computerid=c.computerid and b.orderdetailid=c.orderdetailid " & _
            "and b.productid=d.productid and b.orderstaffid=e.staffid " & _
            "and a.transactionid=" & TransactionID & " and a.computerid=" & ComputerID
        DtData = objDB.List(SQLstr, objCnn)
        ReceiptNumber = ""
        strMonth = ""
        vReceiptNoDisplay = ""
        strID = ""
        TotalAmount = 0
        TotalSale = 0
        TotalPriceProduct = 0
        TotalDiscount = 0
        strReceiptNoSh = ""
        strReceiptNoSh1 = ""

        If DtData.Rows.Count > 0 Then

            For i As Integer = 0 To DtData.Rows.Count - 1
                strID = Convert.ToString(DtData.Rows(i)("ReceiptID"))
                ReceiptNumber = strID.PadLeft(6, "0")
                strID = Convert.ToString(DtData.Rows(i)("ReceiptMonth"))
                strMonth = strID.PadLeft(2, "0")
                strYear = DtData.Rows(i)("ReceiptYear")
                vReceiptNoDisplay = strMonth & strYear & "/" & ReceiptNumber
                strReceiptNoSh1 = vReceiptNoDisplay
                ' All lines come from one transaction and share its receipt fields, so this header
                ' is written once, before the first line.
                If Not (strReceiptNoSh = strReceiptNoSh1) Then

                    dr = dtResult.NewRow
                    dr("ProductCode") = "Receipt No : " & vReceiptNoDisplay
                    dr("ProductName") = "1"
                    dr("UnitPrice") = ""
                    dr("Qty") = ""
                    dr("SubTotal") = ""
                    dr("Discount") = ""
                    dr("Total") = ""
                    dtResult.Rows.Add(dr)

                    strReceiptNoSh = strReceiptNoSh1

                End If

                ' Item rows keep the order the database returns them in, with no grouping by
                ' staff.
                dr = dtResult.NewRow
                dr("ProductCode") = DtData.Rows(i)("ProductCode")
                dr("ProductName") = DtData.Rows(i)("ProductName")
                dr("UnitPrice") = Format(DtData.Rows(i)("Price"), "#,##0.00")
                dr("Qty") = Format(DtData.Rows(i)("Amount"), "#,##0")
                TotalAmount = TotalAmount + (DtData.Rows(i)("Amount"))
                dr("SubTotal") = Format(DtData.Rows(i)("TotalPrice"), "#,##0.00")
                TotalPriceProduct = TotalPriceProduct + (DtData.Rows(i)("TotalPrice"))
                dr("Discount") = Format(DtData.Rows(i)("TotalPrice") - DtData.Rows(i)("SalePrice"), "#,##0.00")
                TotalDiscount = TotalDiscount + (DtData.Rows(i)("TotalPrice") - DtData.Rows(i)("SalePrice"))
                dr("Total") = Format(DtData.Rows(i)("SalePrice"), "#,##0.00")
                TotalSale = TotalSale + (DtData.Rows(i)("SalePrice"))
                dtResult.Rows.Add(dr)
            Next

            dr = dtResult.NewRow
            dr("ProductCode") = ""
            dr("ProductName") = "2"
            dr("UnitPrice") = "Summary"
            dr("Qty") = Format(TotalAmount, "#,##0")
            dr("SubTotal") = Format(TotalPriceProduct, "#,##0.00")
            dr("Discount") = Format(TotalDiscount, "#,##0.00")
            dr("Total") = Format(TotalSale, "#,##0.00")
            dtResult.Rows.Add(dr)

            dr = dtResult.NewRow

            dr("ProductCode") = "Received By : " & DtData.Rows(0)("StaffFirstName") & "  " & DtData.Rows(0)("StaffLastName")
            dr("ProductName") = "1"
            dr("UnitPrice") = ""
            dr("Qty") = ""
            dr("SubTotal") = ""
            dr("Discount") = ""
            dr("Total") = ""
            dtResult.Rows.Add(dr)

        Else

            ' With no lines, the result is one Summary-coded row with empty cells, as in the
            ' StaffID overload.
            dr = dtResult.NewRow

            dr("ProductCode") = ""
            dr("ProductName") = "2"
            dr("UnitPrice") = ""
            dr("Qty") = ""
            dr("SubTotal") = ""
            dr("Discount") = ""
            dr("Total") = ""
            dtResult.Rows.Add(dr)

        End If
        Return dtResult
    End Function

    ''' <summary>
    ''' Returns one row per transaction of the shop and range, with a receipt link, table, open
    ''' time, opening staff, totals and pay type. Returns True on success. On any exception it
    ''' returns False, with the exception text in ResultText.
    ''' </summary>
    Public Function ListSaleReportBypayment(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal ShopID As Integer, ByVal PayTypeID As Integer, ByVal StartDate As Date, ByVal EndDate As Date, ByRef dtResult As DataTable, ByRef ResultText As String) As Boolean

        Dim dr As DataRow
        Dim DtTemp As New DataTable
        Dim strMonth As String = ""
        Dim strID As String = ""
        Dim strYear As String = ""
        Dim strSQL As String
        Dim strReceiptLink As String = ""
        Dim vReceiptNoDisplay As String = ""
        Dim i As Integer
        ' Everything from building the query to filling dtResult is inside the Try. A failure at
        ' any step returns False with the exception text in ResultText, and rows already added to
        ' dtResult stay there.
        Try

            ' PayDetail joins as one row per transaction, so each order line is summed once however
            ' many pay lines the transaction has.
            strSQL = "SELECT os.TransactionID,os.ComputerID,os.SaleDate,tn.TableName,os.OpenTime,os.ReceiptYear,os.ReceiptMonth,os.ReceiptID," & _
                     "s.StaffFirstName,s.StaffLastName,pt.PayType,SUM(ot.Amount)As Amount,SUM(od.SalePrice)As SalePrice,SUM(od.TotalPrice)As TotalPrice " & _
                     "FROM Ordertransaction os INNER JOIN Orderdetail ot ON os.TransactionID=ot.TransactionID AND os.ComputerID=ot.ComputerID " & _
                     "INNER JOIN Orderdiscountdetail od ON ot.OrderdetailID=od.OrderDetailID And ot.TransactionID=od.TransactionID AND ot.ComputerID=od.ComputerID " & _
                     "INNER JOIN (SELECT TransactionID,ComputerID,MIN(PayTypeID) AS PayTypeID FROM PayDetail" & If(PayTypeID > -1, " WHERE PayTypeID=" & PayTypeID, "") & " GROUP BY TransactionID,ComputerID) pd ON os.TransactionID=pd.TransactionID AND os.ComputerID=pd.ComputerID " & _
                     "INNER JOIN Paytype pt ON pd.PayTypeID=pt.TypeID " & _
                     "LEFT JOIN TableNo tn ON os.TableID=tn.TableID " & _
                     "LEFT JOIN Staffs s ON os.OpenStaffID=s.StaffID " & _
                     "WHERE os.SaleDate>=" & DbUtils.FormatDate(StartDate) & " AND os.SaleDate<=" & DbUtils.FormatDate(EndDate) & " AND os.ShopID=" & ShopID

            ' A negative PayTypeID, normally -1, keeps every pay type.
            If PayTypeID > -1 Then

                ' The subquery has already kept only pay lines of this type, so this outer test
                ' keeps the same rows. Without a filter, MIN(PayTypeID) picks one type per
                ' transaction. For example, a transaction paid with types 1 and 3 shows only type
                ' 1's PayType, while a filter of 3 shows it under type 3.
                strSQL = strSQL & " AND pt.TypeID=" & PayTypeID

            End If

            ' Grouping by transaction gives one row per transaction. ORDER BY SaleDate lists them
            ' by sale date, with no stated order among transactions of the same date.
            strSQL = strSQL & " GROUP BY os.TransactionID,os.ComputerID,os.SaleDate ORDER BY os.SaleDate"

            DtTemp = objDB.List(strSQL, objCnn)
            ' Clearing the columns first lets a reused table be rebuilt. Columns added without a
            ' type are String columns.
            dtResult.Columns.Clear()
            dtResult.Columns.Add("ReceiptNo")
            dtResult.Columns.Add("TableName")
            dtResult.Columns.Add("OpenTime")
            dtResult.Columns.Add("StaffName")
            dtResult.Columns.Add("Qty")
            dtResult.Columns.Add("Amount")
            dtResult.Columns.Add("Discount")
            dtResult.Columns.Add("TotalAmount")
            dtResult.Columns.Add("PaymentType")
            Dim tempStr As String = ""

            If DtTemp.Rows.Count > 0 Then

                For i = 0 To DtTemp.Rows.Count - 1
                    dr = dtResult.NewRow
                    strMonth = ""
                    strID = ""
                    tempStr = ""
                    ' A receipt id that cannot convert to String raises an exception here, which
                    ' the Catch turns into a False result.
                    tempStr = DtTemp.Rows(i)("receiptid")

                    ' For example, receipt id 42 is padded to "000042", and month 5 becomes "05".
                    strID = tempStr.PadLeft(6, "0")

                    tempStr = DtTemp.Rows(i)("receiptmonth")

                    strMonth = tempStr.PadLeft(2, "0")
                    strYear = DtTemp.Rows(i)("receiptyear")

                    vReceiptNoDisplay = strMonth & strYear & "/" & strID
                    ' The link adds Action=1 ahead of the transaction keys and passes no StaffID,
                    ' unlike the link in GetReportbyBillAndReceipt.
                    strReceiptLink = "<a href=""JavaScript: newWindow = window.open( '../Reports/SaleReportByStaff_Viewdetail.aspx?Action=1&" & "TransactionID=" & DtTemp.Rows(i)("TransactionID") & "&ComputerID=" & DtTemp.Rows(i)("ComputerID") & "', '', 'width=900,height=700,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">" & vReceiptNoDisplay & "</a>"
                    dr("ReceiptNo") = strReceiptLink
                    ' TableName and the staff names come from left joins, so a transaction with no
                    ' table row or no opening staff row is still listed.
                    dr("TableName") = DtTemp.Rows(i)("tablename")
                    ' OpenTime is written as a two-digit day, the full month name in the current
                    ' culture, a four-digit year and the time.
                    dr("OpenTime") = Format(DtTemp.Rows(i)("opentime"), "dd MMMM yyyy HH:mm:ss")
                    dr("StaffName") = DtTemp.Rows(i)("stafffirstname") & "  " & DtTemp.Rows(i)("stafflastname")
                    ' Qty stores the raw summed Amount, without the #,##0 formatting used for the
                    ' other numbers.
                    dr("Qty") = DtTemp.Rows(i)("amount")
                    dr("Amount") = Format(DtTemp.Rows(i)("totalprice"), "#,##0.00")
                    ' Discount is TotalPrice minus SalePrice, so 500.00 − 450.00 shows 50.00.
                    dr("Discount") = Format(DtTemp.Rows(i)("totalprice") - DtTemp.Rows(i)("saleprice"), "#,##0.00")
                    dr("TotalAmount") = Format(DtTemp.Rows(i)("saleprice"), "#,##0.00")
                    dr("PaymentType") = DtTemp.Rows(i)("paytype")
                    dtResult.Rows.Add(dr)

                Next

            Else


                ' With no transactions, one blank row is returned and the function still returns
                ' True.
                dr = dtResult.NewRow

                dr("ReceiptNo") = ""
                dr("TableName") = ""
                dr("OpenTime") = ""
                dr("StaffName") = ""
                dr("Qty") = ""
                dr("Amount") = ""
                dr("Discount") = ""
                dr("TotalAmount") = ""
                dr("PaymentType") = ""
                dtResult.Rows.Add(dr)

            End If

            Return True
        Catch ex As Exception
            ' ex.ToString carries the exception type, message and stack trace, not only the
            ' message.
            ResultText = ex.ToString
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the sale date of the transaction's record rows and also stores it in SaleDate. A
    ''' transaction with no record row makes Rows(0) throw.
    ''' </summary>
    Public Function ListSaleDate(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal TransactionID As Integer, ByVal ComputerID As Integer, ByRef SaleDate As Date) As Date

        Dim DtTemp As DataTable
        ' Group By collapses the transaction's record rows into one, so a single SaleDate comes
        ' back even when the transaction has several bill prints and a receipt.
        DtTemp = objDB.List("Select Saledate From recordordertransaction " &
                " Where transactionid=" & TransactionID & " And computerid=" & ComputerID &
                " Group By transactionid,computerid", objCnn)

        ' The ByRef SaleDate and the return value hold the same date.
        SaleDate = DtTemp.Rows(0)("SaleDate")
        Return SaleDate

    End Function

End Class
