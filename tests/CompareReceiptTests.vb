Imports Xunit

Public Class CompareReceiptTests
    ''' <summary>
    ''' Passing Day1 as both start and end limits a report to that single sale date. Day1.AddDays(1)
    ''' and later give ranges with no rows at all.
    ''' </summary>
    Private Shared ReadOnly Day1 As New Date(2026, 12, 1)

    ''' <summary>
    ''' Two shops (Siam in display mode 1, Chiang Mai in mode 2). Transaction 100/1 at Siam has two
    ''' bill prints (4 for 360.00, then 4 for 400.00) and a receipt R0001 of 350.00 with a promotion and two pay
    ''' types; transaction 101/1 has one bill and a receipt of the same 200.00 with 7.00 of
    ''' TransactionExcludeVAT and no service charge. Order 100/1 holds a
    ''' line of Anan (Rice) and one of Chai (Tea).
    ''' </summary>
    Private Shared Sub Lay(ByVal db As Db)
        ' DisplayReceiptVATableType sets how receipt detail shows charges. Shop 2 (mode 1) folds
        ' service-charge VAT into the ServiceCharge line, while shop 3 (mode 2) prints a separate
        ' VAT line. Both use the same transaction rows.
        db.Add("productlevel", "ProductLevelID,ProductLevelCode,ProductLevelName,DisplayReceiptVATableType", 2, "S01", "Siam", 1)
        db.Add("productlevel", "ProductLevelID,ProductLevelCode,ProductLevelName,DisplayReceiptVATableType", 3, "S02", "Chiang Mai", 2)
        db.Add("tableno", "TableID,TableName", 1, "T1")
        db.Add("staffrole", "StaffRoleID,StaffRoleName", 1, "Cashier")
        ' Role 1 has access to both shops, and the staff reports reach staff through staffaccess.
        ' A shop with no access row, such as shop 4 added later, therefore lists no staff.
        db.Add("staffaccess", "StaffRoleID,ProductLevelID", 1, 2)
        db.Add("staffaccess", "StaffRoleID,ProductLevelID", 1, 3)
        db.Add("staffs", "StaffID,StaffCode,StaffFirstName,StaffLastName,StaffRoleID", 10, "ST10", "Anan", "Boon", 1)
        db.Add("staffs", "StaffID,StaffCode,StaffFirstName,StaffLastName,StaffRoleID", 11, "ST11", "Chai", "Dee", 1)
        db.Add("paytype", "TypeID,PayType", 1, "Cash")
        db.Add("paytype", "TypeID,PayType", 2, "Card")
        db.Add("productgroup", "ProductGroupID,ProductGroupCode,ProductGroupName,ProductLevelID", 20, "G1", "Food", 2)
        db.Add("productgroup", "ProductGroupID,ProductGroupCode,ProductGroupName,ProductLevelID", 21, "G2", "Drink", 2)
        db.Add("productgroup", "ProductGroupID,ProductGroupCode,ProductGroupName,ProductLevelID", 22, "G3", "Snack", 3)
        ' Group 23 belongs to shop 2 but is marked Deleted, so ListProductGroup returns only G1
        ' and G2 for that shop.
        db.Add("productgroup", "ProductGroupID,ProductGroupCode,ProductGroupName,ProductLevelID,Deleted", 23, "G4", "Old", 2, 1)
        db.Add("productdept", "ProductDeptID,ProductDeptCode,ProductDeptName,ProductGroupID", 30, "D1", "Dishes", 20)
        db.Add("productdept", "ProductDeptID,ProductDeptCode,ProductDeptName,ProductGroupID", 31, "D2", "Drinks", 21)
        db.Add("products", "ProductID,ProductCode,ProductName,ProductDeptID", 1000, "P1000", "Rice", 30)
        db.Add("products", "ProductID,ProductCode,ProductName,ProductDeptID", 1001, "P1001", "Tea", 31)

        ' Each recordordertransaction row is one print. Rows with FrontFunctionID 3 carry an empty
        ' ReceiptNumber (bill prints), rows with 4 carry a receipt number, and
        ' CurrentNoPrintBillDetail counts the bill prints.
        Const rec As String = "RecordID,TransactionID,ComputerID,FrontFunctionID,ShopID,SaleDate,TableID,ReceiptNumber,TotalProductAmount,TotalPayAmount,RecordDateTime,CurrentNoPrintBillDetail,ServiceCharge,ServiceChargeVAT,TransactionExcludeVAT,RecordStaffID"
        ' Transaction 100 prints its bill twice, with 4 items at 360 and then 4 at 400. Its
        ' receipt has 3 items for 350, so comparing the last bill gives DiffQty 3-4 = -1 and
        ' DiffAmount 350-400 = -50.
        db.Add("recordordertransaction", rec, 1, 100, 1, 3, 2, Day1, 1, "", 4, 360, Day1.AddHours(12), 1, 0, 0, 0, 10)
        db.Add("recordordertransaction", rec, 2, 100, 1, 3, 2, Day1, 1, "", 4, 400, Day1.AddHours(13), 2, 0, 0, 0, 10)
        db.Add("recordordertransaction", rec, 3, 100, 1, 4, 2, Day1, 1, "R0001", 3, 350, Day1.AddHours(14), 2, 10, 0.7, 7, 11)
        ' Transaction 101's bill and receipt agree at 2 items and 200, so its compare row has Diff
        ' "0". Only its receipt carries TransactionExcludeVAT 7.
        db.Add("recordordertransaction", rec, 4, 101, 1, 3, 2, Day1, 1, "", 2, 200, Day1.AddHours(15), 1, 0, 0, 0, 10)
        db.Add("recordordertransaction", rec, 5, 101, 1, 4, 2, Day1, 1, "R0002", 2, 200, Day1.AddHours(16), 1, 0, 0, 7, 10)
        Const line As String = "RecordID,TransactionID,ComputerID,OrderDetailID,ProductID,OtherProductName,Amount,PricePerUnit,TotalPrice,SalePrice"
        ' Lines attach to a print through RecordID. Record 3's rice line has a subtotal of 3 x 120
        ' = 360 and a sale price of 340, a discount of 20. The open-food line has a DBNull
        ' ProductID, so its code shows empty and OtherProductName stands in for the name.
        db.Add("recordorderdetail", line, 1, 100, 1, 1, 1000, "", 4, 90, 360, 360)
        db.Add("recordorderdetail", line, 2, 100, 1, 1, 1000, "", 4, 100, 400, 400)
        db.Add("recordorderdetail", line, 3, 100, 1, 1, 1000, "", 3, 120, 360, 340)
        db.Add("recordorderdetail", line, 3, 100, 1, 2, DBNull.Value, "Open food", 1, 0, 0, 0)
        ' This 20 discount on record 3 links through price group 5, which supplies the name on the
        ' "Promotion Info" line.
        db.Add("recordpromotiondetail", "RecordID,TransactionID,ComputerID,PriceGroupID,TotalDiscount", 3, 100, 1, 5, 20)
        db.Add("promotionpricegroup", "PriceGroupID,PromotionPriceName", 5, "Buy 3")
        ' The two payments for transaction 100 add up to its 350 receipt: 200 cash plus 150 card.
        ' They are listed in this order, as "Cash,Card".
        db.Add("paydetail", "TransactionID,ComputerID,PayTypeID,Amount", 100, 1, 1, 200)
        db.Add("paydetail", "TransactionID,ComputerID,PayTypeID,Amount", 100, 1, 2, 150)
        db.Add("paydetail", "TransactionID,ComputerID,PayTypeID,Amount", 101, 1, 1, 200)

        ' The receipt label is built from ReceiptMonth, then ReceiptYear, then ReceiptID padded to
        ' six digits (15 becomes 000015). NoCustomer 2 is the divisor in the per-customer figures,
        ' and OpenStaffID names the staff in the payment report.
        db.Add("ordertransaction", "TransactionID,ComputerID,ShopID,SaleDate,TransactionStatusID,ReceiptYear,ReceiptMonth,ReceiptID,DocType,CloseComputerID,NoCustomer,TableID,OpenTime,OpenStaffID",
               100, 1, 2, Day1, 2, 2026, 12, 15, 8, 1, 2, 1, Day1.AddHours(11), 10)
        db.Add("documenttype", "DocumentTypeID,ComputerID,LangID,ShopID,DocumentTypeHeader", 8, 1, 2, 0, "RC")
        ' Staff 10 orders 3 rice at 100 and staff 11 orders 1 tea at 50. These orderdetail rows,
        ' rather than recordorderdetail, feed the per-staff reports.
        db.Add("orderdetail", "OrderDetailID,TransactionID,ComputerID,ProductID,OrderStaffID,Amount,Price", 1, 100, 1, 1000, 10, 3, 100)
        db.Add("orderdetail", "OrderDetailID,TransactionID,ComputerID,ProductID,OrderStaffID,Amount,Price", 2, 100, 1, 1001, 11, 1, 50)
        ' Retail 300 against a sale price of 280 gives the rice line a discount of 20. The tea
        ' line has no discount.
        db.Add("orderdiscountdetail", "OrderDetailID,TransactionID,ComputerID,TotalRetailPrice,TotalPrice,SalePrice", 1, 100, 1, 300, 300, 280)
        db.Add("orderdiscountdetail", "OrderDetailID,TransactionID,ComputerID,TotalRetailPrice,TotalPrice,SalePrice", 2, 100, 1, 50, 50, 50)
    End Sub

    ''' <summary>Each row as its cells joined by "|".</summary>
    Private Shared Function Rows(ByVal dt As DataTable) As List(Of String)
        ' DBNull cells join as empty fields, so a blank report row reads as a run of "|"
        ' separators.
        Dim lines As New List(Of String)
        For Each r As DataRow In dt.Rows
            lines.Add(String.Join("|", r.ItemArray))
        Next
        Return lines
    End Function

    Private Shared Function Link(ByVal label As String) As String
        ' Report cells hold an HTML anchor, and the tests assert only its ending ">label</a>", not
        ' the link target.
        Return """>" & label & "</a>"
    End Function

    <Fact>
    Public Sub ReceiptCompareBillSetsTheLastBillAgainstTheReceipt()
        Using db As New Db
            Lay(db)
            Dim dt As New DataTable
            ' The arguments are shop 2, a one-day range and diff mode 1. In mode 1 every
            ' transaction is kept, giving one row each for 100 and 101.
            Dim result As DataTable = New ClsCompareReceipt().ReceiptCompareBill(db.Util, db.Cnn, 2, Day1, Day1, 1, dt)
            Assert.Equal(2, result.Rows.Count)
            ' Transaction 100's row carries BillQty 4 and BillAmount 400, which shows that it is
            ' compared using its last bill print.
            Dim short100 As DataRow = result.Select("BillQty='4'")(0)
            Assert.EndsWith(Link("R0001"), short100("ReceiptNo"))
            ' A bill print has no receipt number, so its label is "N/A-" followed by
            ' TransactionID/ComputerID.
            Assert.EndsWith(Link("N/A-100/1"), short100("BillNo"))
            ' PrintAmount 2 is the last bill's CurrentNoPrintBillDetail. Diff 1 flags the mismatch
            ' traced above, and BillTime is that print's RecordDateTime.
            Assert.Equal("2|4|400.00|01/12/2026 13:00:00|-1|-50.00|1", String.Join("|", short100("PrintAmount"), short100("BillQty"), short100("BillAmount"), short100("BillTime"), short100("DiffQty"), short100("DiffAmount"), short100("Diff")))
            Assert.Equal("0", result.Select("BillQty='2'")(0)("Diff"))

            ' Once the receipt's number is NULL, the receipt cell falls back to the same N/A label
            ' as the bill.
            db.Util.sqlExecute("UPDATE recordordertransaction SET ReceiptNumber=NULL WHERE TransactionID=101", db.Cnn)
            dt = New DataTable
            Dim unnumbered As DataRow = New ClsCompareReceipt().ReceiptCompareBill(db.Util, db.Cnn, 2, Day1, Day1, 1, dt).Select("BillQty='2'")(0)
            Assert.EndsWith(Link("N/A-101/1"), unnumbered("ReceiptNo"))
            Assert.EndsWith(Link("N/A-101/1"), unnumbered("BillNo"))
        End Using
    End Sub

    <Fact>
    Public Sub ReceiptCompareBillDiff2KeepsShortRowsAndAnEmptyRangeGivesOneBlankRow()
        Using db As New Db
            Lay(db)
            Dim dt As New DataTable
            ' Diff mode 2 keeps only transactions whose bill and receipt disagree, so only
            ' transaction 100 remains.
            Dim flagged As DataTable = New ClsCompareReceipt().ReceiptCompareBill(db.Util, db.Cnn, 2, Day1, Day1, 2, dt)
            Assert.EndsWith(Link("R0001"), flagged.Rows.Cast(Of DataRow).Single()("ReceiptNo"))

            dt = New DataTable
            ' A range with no sales still returns one row. Every cell is empty except the last,
            ' which holds 1.
            Dim blank As DataTable = New ClsCompareReceipt().ReceiptCompareBill(db.Util, db.Cnn, 2, Day1.AddDays(1), Day1.AddDays(2), 1, dt)
            Assert.Equal("||||||||||||1", Rows(blank).Single())
        End Using
    End Sub

    <Fact>
    Public Sub ReceiptCompareBill2ListsEveryPrintAndTheShortOnes()
        Using db As New Db
            Lay(db)
            Dim ds As New DataSet
            ' ds receives two tables. The first lists every bill print together with its receipt,
            ' and the second keeps only the prints of transactions that differ.
            Call New ClsCompareReceipt().ReceiptCompareBill2(db.Util, db.Cnn, 2, Day1, Day1, 1, ds)
            Dim full As DataTable = ds.Tables(0)
            ' There are three rows: two bill prints for transaction 100 and one for 101.
            Assert.Equal(3, full.Rows.Count)
            Dim prints() As DataRow = full.Select("BillTableName='T1' And BillNo LIKE '%>100/1</a>'")
            Assert.Equal(2, prints.Length)
            ' The receipt number, pay types and receipt amount appear on only one of transaction
            ' 100's print rows. The other print row leaves those three cells empty.
            Assert.EndsWith(Link("R0001"), prints(0)("ReceiptNo"))
            Assert.Equal("Cash,Card", prints(0)("PaymentType"))
            Assert.Equal("||", prints(1)("ReceiptNo") & "|" & prints(1)("PaymentType") & "|" & prints(1)("ReceiptAmount"))
            ' Line has the same value for every print of one transaction and a different value for
            ' the next transaction, so it groups the rows.
            Assert.Equal(prints(0)("Line"), prints(1)("Line"))
            Assert.NotEqual(prints(0)("Line"), full.Select("BillNo LIKE '%>101/1</a>'")(0)("Line"))
            Assert.Equal({"1", "1"}, prints.Select(Function(r) CStr(r("Diff"))))
            Assert.Equal(2, ds.Tables(1).Rows.Count)
            ' The second table holds only transaction 100's two prints, because 101 matches its
            ' bill.
            Assert.All(Rows(ds.Tables(1)), Sub(r) Assert.Contains(">100/1</a>", r))
        End Using
    End Sub

    <Fact>
    Public Sub ListPaymentTypeGivesTheReceiptsPayTypes()
        Using db As New Db
            Lay(db)
            ' The result has one row per paydetail row of transaction 100 on computer 1, with the
            ' pay type's name added and the amount given two decimals.
            Assert.Equal({"100|1|1|Cash|200.00", "100|1|2|Card|150.00"}, Rows(New ClsCompareReceipt().ListPaymentType(db.Util, db.Cnn, 100, 1)))
        End Using
    End Sub

    <Fact>
    Public Sub ListRecordOrderDetailInMode1JoinsServiceChargeAndVat()
        Using db As New Db
            Lay(db)
            Dim dt As New DataTable
            ' The fourth argument, 2, is the shop, which selects display mode 1.
            Dim lines As List(Of String) = Rows(New ClsCompareReceipt().ListRecordOrderDetail(db.Util, db.Cnn, 100, 1, 2, dt))
            ' Bill prints come before the receipt section, so the test finds the receipt header
            ' and checks every line from there to the end.
            Dim receipt As Integer = lines.IndexOf("Receipt |1|||||")
            ' The second column marks the row kind: 1 for headings, 2 for Summary, 3 for money
            ' totals and 4 for the closing row. ServiceCharge is 10 + 0.7 = 10.70, and Grand Total
            ' is 340 + 10.70 = 350.70. Received By comes from the receipt's RecordStaffID 11.
            Assert.Equal({"Receipt |1|||||", "R0001 : 1 December 2026 14:00:00|1|||||",
                          "P1000|Rice|120.00|3|360.00|20.00|340.00", "|Open food|0.00|1|0.00|0.00|0.00",
                          "|2|Summary|4|360.00|20.00|340.00", "|3||||ServiceCharge|10.70", "|3||||Grand Total|350.70", "|1|||| |",
                          "Promotion Info : Buy 3|5|||||20.00", "Payment : Cash : 200.00,Card : 150.00|1|||||",
                          "Received By : Chai  Dee|1|||||", "|4|||||"}, lines.Skip(receipt))
            ' Bill prints are numbered, and in mode 1 they take the N/A label because they have no
            ' receipt number.
            Assert.Equal({"Print Bill # 1|1|||||", "N/A-100/1 : 1 December 2026 12:00:00|1|||||"}, lines.Take(2))
            ' Printed By comes from the bill prints' RecordStaffID 10.
            Assert.Contains("Printed By : Anan  Boon|1|||||", lines)
            Assert.Equal(2, lines.Where(Function(l) l = "Code|ProductName|UnitPrice|Qty|SubTotal|Discount|Total").Count())
        End Using
    End Sub

    <Fact>
    Public Sub ListRecordOrderDetailInMode2ShowsVatAndAlwaysAGrandTotal()
        Using db As New Db
            Lay(db)
            Dim dt As New DataTable
            ' Shop 3 selects display mode 2 for the same transaction.
            Dim lines As List(Of String) = Rows(New ClsCompareReceipt().ListRecordOrderDetail(db.Util, db.Cnn, 100, 1, 3, dt))
            ' In mode 2 a bill's label is TransactionID/ComputerID with no "N/A-" prefix.
            Assert.Equal("100/1 : 1 December 2026 12:00:00|1|||||", lines(1))
            ' Every print ends with a Grand Total: 360 and 400 for the two bills, and 340 + 10 +
            ' 7.70 = 357.70 for the receipt.
            Assert.Equal({"|3||||Grand Total|360.00", "|3||||Grand Total|400.00", "|3||||Grand Total|357.70"}, lines.Where(Function(l) l.Contains("Grand Total")))
            Dim total As Integer = lines.IndexOf("|3||||Grand Total|357.70")
            ' The VAT line is TransactionExcludeVAT 7 plus ServiceChargeVAT 0.7 = 7.70, and
            ' ServiceCharge stays at 10.00.
            Assert.Equal({"|2|Summary|4|360.00|20.00|340.00", "|3||||ServiceCharge|10.00", "|3||||VAT|7.70"}, lines.Skip(total - 3).Take(3))
            Assert.Equal(2, lines.Where(Function(l) l = "Code|ProductName|UnitPrice|Qty|SubTotal|Discount|Total").Count())

            dt = New DataTable
            lines = Rows(New ClsCompareReceipt().ListRecordOrderDetail(db.Util, db.Cnn, 101, 1, 3, dt))
            ' Transaction 101 has no recordorderdetail lines, so its bill totals 0.00. Its receipt
            ' has no service charge but still shows VAT 7.00 and a Grand Total of 7.00.
            Assert.Equal({"|3||||Grand Total|0.00", "|3||||VAT|7.00", "|3||||Grand Total|7.00"}, lines.Where(Function(l) l.StartsWith("|3|")))
        End Using
    End Sub

    <Fact>
    Public Sub ListProductGroupGivesTheShopsGroups()
        Using db As New Db
            Lay(db)
            ' The result excludes shop 3's G3 and the deleted G4. Each row gives the shop ID,
            ' group ID, code and name.
            Assert.Equal({"2|20|G1|Food", "2|21|G2|Drink"}, Rows(New ClsCompareReceipt().ListProductGroup(db.Util, db.Cnn, 2)))
        End Using
    End Sub

    <Fact>
    Public Sub GetReportByStaffGivesGroupsProductsAndTotalsPerStaff()
        Using db As New Db
            Lay(db)
            Dim dt As New DataTable
            ' With shop 2 and -1 for staff, each staff member gets a block: a location and staff
            ' heading, a group heading, product lines, a group total and a Grand ToTal. In the
            ' Grand ToTal, the share columns read 100%. The rice line is 3 x 100 = 300, less 20,
            ' giving 280.
            Assert.Equal({"Location : Siam<br>StaffCode : ST10:Anan Boon|1|||||||", "Food|1|||||||",
                          "P1000|Rice|3|100.00|300.00|100.00|20.00|280.00|100.00", "-|Total for Food|3|100.00|300.00|100.00|20.00|280.00|100.00",
                          "-|Grand ToTal|3|100%|300.00|100%|20.00|280.00|100%",
                          "Location : Siam<br>StaffCode : ST11:Chai Dee|1|||||||", "Drink|1|||||||",
                          "P1001|Tea|1|100.00|50.00|100.00|0.00|50.00|100.00", "-|Total for Drink|1|100.00|50.00|100.00|0.00|50.00|100.00",
                          "-|Grand ToTal|1|100%|50.00|100%|0.00|50.00|100%"},
                         Rows(New ClsCompareReceipt().GetReportByStaff(db.Util, db.Cnn, 2, -1, Day1, Day1, dt)))
        End Using
    End Sub

    <Fact>
    Public Sub GetReportbyBillAndReceiptGivesReceiptsKpiAndTotals()
        Using db As New Db
            Lay(db)
            Dim dt As New DataTable
            ' An empty staff filter returns both staff members for shop 2.
            Dim lines As List(Of String) = Rows(New ClsCompareReceipt().GetReportbyBillAndReceipt(db.Util, db.Cnn, 2, "", Day1, Day1, dt))
            Assert.Equal(7, lines.Count)
            Assert.Equal("StaffCode : ST10:Anan Boon|-||||", lines(0))
            Assert.StartsWith("Siam|", lines(1))
            ' The figures are NoCustomer 2, sales of 280 at 280/2 = 140.00 per customer, and a
            ' share of 280/330 = 84.85 percent of the shop's sales.
            Assert.EndsWith(Link("122026/000015") & "|2|140.00|280.00|84.85", lines(1))
            Assert.Equal({"-|Sub Total|2|140.00|280.00|84.85", "StaffCode : ST11:Chai Dee|-||||"}, lines.Skip(2).Take(2))
            Assert.EndsWith("|2|25.00|50.00|15.15", lines(4))
            ' The Grand Total has 2 + 2 = 4 customers and 280 + 50 = 330 in sales, so 330/4 =
            ' 82.50 per customer.
            Assert.Equal({"-|Sub Total|2|25.00|50.00|15.15", "-|Grand Total|4|82.50|330.00|100.00"}, lines.Skip(5))
        End Using
    End Sub

    <Fact>
    Public Sub StaffReportsWithNoSalesGiveOneBlankRow()
        Using db As New Db
            Lay(db)
            Dim dt As New DataTable
            ' A day with no sales gives a single row of empty cells. The bill report's row has "-"
            ' in its second cell.
            Assert.Equal("||||||||", Rows(New ClsCompareReceipt().GetReportByStaff(db.Util, db.Cnn, 2, -1, Day1.AddDays(1), Day1.AddDays(1), dt)).Single())
            dt = New DataTable
            Assert.Equal("|-||||", Rows(New ClsCompareReceipt().GetReportbyBillAndReceipt(db.Util, db.Cnn, 2, "", Day1.AddDays(1), Day1.AddDays(1), dt)).Single())

            ' A shop that no staff role may tag.
            db.Add("productlevel", "ProductLevelID,ProductLevelCode,ProductLevelName", 4, "S03", "Phuket")
            dt = New DataTable
            ' Shop 4 has no staffaccess row, so both reports give the same single blank row even
            ' though it is inside the range.
            Assert.Equal("||||||||", Rows(New ClsCompareReceipt().GetReportByStaff(db.Util, db.Cnn, 4, -1, Day1, Day1, dt)).Single())
            dt = New DataTable
            Assert.Equal("|-||||", Rows(New ClsCompareReceipt().GetReportbyBillAndReceipt(db.Util, db.Cnn, 4, "", Day1, Day1, dt)).Single())
        End Using
    End Sub

    <Fact>
    Public Sub StaffReportsOverAllShopsKeepEachShopApart()
        Using db As New Db
            Lay(db)
            ' This adds transaction 102 at shop 3: receipt ID 16, one customer, and one rice at
            ' 100 ordered by staff 10 with no discount.
            db.Add("ordertransaction", "TransactionID,ComputerID,ShopID,SaleDate,TransactionStatusID,ReceiptYear,ReceiptMonth,ReceiptID,DocType,CloseComputerID,NoCustomer",
                   102, 1, 3, Day1, 2, 2026, 12, 16, 8, 1, 1)
            db.Add("orderdetail", "OrderDetailID,TransactionID,ComputerID,ProductID,OrderStaffID,Amount,Price", 3, 102, 1, 1000, 10, 1, 100)
            db.Add("orderdiscountdetail", "OrderDetailID,TransactionID,ComputerID,TotalRetailPrice,TotalPrice,SalePrice", 3, 102, 1, 100, 100, 100)
            Dim dt As New DataTable
            ' Shop -1 covers every shop. Shop 2's ten lines come first, then shop 3's five under
            ' their own location heading and their own Grand ToTal.
            Dim lines As List(Of String) = Rows(New ClsCompareReceipt().GetReportByStaff(db.Util, db.Cnn, -1, -1, Day1, Day1, dt))
            Assert.Equal(15, lines.Count)
            Assert.Equal({"P1000|Rice|3|100.00|300.00|100.00|20.00|280.00|100.00", "-|Total for Food|3|100.00|300.00|100.00|20.00|280.00|100.00"}, lines.Skip(2).Take(2))
            Assert.Equal({"Location : Chiang Mai<br>StaffCode : ST10:Anan Boon|1|||||||", "Food|1|||||||",
                          "P1000|Rice|1|100.00|100.00|100.00|0.00|100.00|100.00", "-|Total for Food|1|100.00|100.00|100.00|0.00|100.00|100.00",
                          "-|Grand ToTal|1|100%|100.00|100%|0.00|100.00|100%"}, lines.Skip(10))

            dt = New DataTable
            lines = Rows(New ClsCompareReceipt().GetReportbyBillAndReceipt(db.Util, db.Cnn, -1, "", Day1, Day1, dt))
            Assert.Equal(11, lines.Count)
            ' Shop 2's block ends with its own Grand Total at index 6. Shop 3's single receipt
            ' then takes a 100.00 percent share of that shop.
            Assert.Equal("-|Grand Total|4|82.50|330.00|100.00", lines(6))
            Assert.Equal("StaffCode : ST10:Anan Boon|-||||", lines(7))
            Assert.EndsWith(Link("122026/000016") & "|1|100.00|100.00|100.00", lines(8))
            Assert.Equal({"-|Sub Total|1|100.00|100.00|100.00", "-|Grand Total|1|100.00|100.00|100.00"}, lines.Skip(9))
        End Using
    End Sub

    <Fact>
    Public Sub ListRecordOrderDetailByStaffGivesOneOrAllStaffsLines()
        Using db As New Db
            Lay(db)
            Dim dt As New DataTable
            ' Passing staff 10 lists only that staff member's order lines, under the receipt label
            ' built from the receipt fields.
            Assert.Equal({"Receipt No : 122026/000015|1|||||", "P1000|Rice|100.00|3|300.00|20.00|280.00",
                          "|2|Summary|3|300.00|20.00|280.00", "Received By : Anan  Boon|1|||||"},
                         Rows(New ClsCompareReceipt().ListRecordOrderDetailByStaff(db.Util, db.Cnn, 100, 1, 10, dt)))
            dt = New DataTable
            ' The overload with no staff argument lists both order lines. Its Summary is 4 items,
            ' 300 + 50 = 350 retail, 20 discount and 330 sale.
            Dim all As List(Of String) = Rows(New ClsCompareReceipt().ListRecordOrderDetailByStaff(db.Util, db.Cnn, 100, 1, dt))
            Assert.Equal(5, all.Count)
            Assert.Contains("P1001|Tea|50.00|1|50.00|0.00|50.00", all)
            Assert.Contains("|2|Summary|4|350.00|20.00|330.00", all)
        End Using
    End Sub

    <Fact>
    Public Sub ListSaleReportBypaymentGivesOneRowPerTransaction()
        Using db As New Db
            Lay(db)
            Dim dt As New DataTable
            Dim text As String = ""
            ' Pay type -1 does not narrow by pay type. The single row has 4.00 items, 350 retail,
            ' 20 discount and 330 sale, and ends in Cash.
            Assert.True(New ClsCompareReceipt().ListSaleReportBypayment(db.Util, db.Cnn, 2, -1, Day1, Day1, dt, text))
            Dim row As DataRow = dt.Rows.Cast(Of DataRow).Single()
            Assert.EndsWith(Link("122026/000015"), row("ReceiptNo"))
            Assert.Equal("T1|01 December 2026 11:00:00|Anan  Boon", row("TableName") & "|" & row("OpenTime") & "|" & row("StaffName"))
            Assert.EndsWith("|4.00|350.00|20.00|330.00|Cash", Rows(dt).Single())
        End Using
    End Sub

    <Fact>
    Public Sub ListSaleReportBypaymentNarrowsToOnePayTypeAndReportsAFailure()
        Using db As New Db
            Lay(db)
            Dim dt As New DataTable
            Dim text As String = ""
            ' Pay type 2 narrows to the card payment but still returns the same transaction's row.
            Assert.True(New ClsCompareReceipt().ListSaleReportBypayment(db.Util, db.Cnn, 2, 2, Day1, Day1, dt, text))
            Assert.EndsWith("|4.00|350.00|20.00|330.00|Card", Rows(dt).Single())

            ' With no connection the call returns False instead of throwing, and the error message
            ' arrives through text, which is passed by reference.
            Assert.False(New ClsCompareReceipt().ListSaleReportBypayment(db.Util, Nothing, 2, 2, Day1, Day1, dt, text))
            Assert.NotEmpty(text)
        End Using
    End Sub

    <Fact>
    Public Sub ListSaleDateGivesTheTransactionsSaleDate()
        Using db As New Db
            Lay(db)
            Dim saleDate As Date
            ' The sale date is both returned and written into the ByRef argument.
            Assert.Equal(Day1, New ClsCompareReceipt().ListSaleDate(db.Util, db.Cnn, 100, 1, saleDate))
            Assert.Equal(Day1, saleDate)
        End Using
    End Sub
End Class
