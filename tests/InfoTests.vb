Imports Xunit

Public Class InfoTests
    Private ReadOnly Info As New ClsInfo

    ''' <summary>
    ''' Shops 2 and 3 (and head office 1, which is no shop list's), role Cashier with access to
    ''' shop 2 and role Cook to shop 3, a staff member of each and a deleted one; groups, departments
    ''' and products under both shops.
    ''' </summary>
    Private Shared Sub Lay(ByVal db As Db)
        ' Search_Ip_And_Base reads DatabaseName and IpAddress.
        Const shop As String = "ProductLevelID,ProductLevelCode,ProductLevelName,DatabaseName,IpAddress"
        ' Shop 1 has a productlevel row like the others, yet ShopInfo is expected to list only
        ' shops 2 and 3.
        db.Add("productlevel", shop, 1, "HQ", "Head office", "hq", "hq.local")
        db.Add("productlevel", shop, 2, "S01", "Siam", "siam", "siam.local")
        db.Add("productlevel", shop, 3, "S02", "Chiang Mai", "cm", "cm.local")
        db.Add("staffrole", "StaffRoleID,StaffRoleName", 1, "Cashier")
        db.Add("staffrole", "StaffRoleID,StaffRoleName", 2, "Cook")
        ' Role 1 reaches only shop 2 and role 2 only shop 3. ListOrderStaff and ListStaffRole find
        ' staff and roles through these rows.
        db.Add("staffaccess", "StaffRoleID,ProductLevelID", 1, 2)
        db.Add("staffaccess", "StaffRoleID,ProductLevelID", 2, 3)
        Const staff As String = "StaffID,StaffCode,StaffFirstName,StaffLastName,StaffRoleID,Deleted"
        db.Add("staffs", staff, 10, "ST10", "Anan", "Boon", 1, 0)
        db.Add("staffs", staff, 11, "ST11", "Chai", "Dee", 2, 0)
        ' Staff 12 is Deleted, so StaffInfo and ListOrderStaff leave it out even though its role
        ' has access to shop 2.
        db.Add("staffs", staff, 12, "ST12", "Gone", "Away", 1, 1)
        Const group As String = "ProductGroupID,ProductGroupCode,ProductGroupName,ProductLevelID,IsComment"
        db.Add("productgroup", group, 20, "G1", "Food", 2, 0)
        db.Add("productgroup", group, 21, "G2", "Drink", 3, 0)
        ' Group 22 is flagged IsComment, so SearchProductGroup leaves it out of shop 2's list.
        db.Add("productgroup", group, 22, "G3", "Notes", 2, 1)
        db.Add("productdept", "ProductDeptID,ProductDeptCode,ProductDeptName,ProductGroupID", 30, "D1", "Rice dishes", 20)
        db.Add("productdept", "ProductDeptID,ProductDeptCode,ProductDeptName,ProductGroupID", 31, "D2", "Noodles", 20)
        db.Add("productdept", "ProductDeptID,ProductDeptCode,ProductDeptName,ProductGroupID", 32, "D3", "Tea", 21)
        Const product As String = "ProductID,ProductCode,ProductName,ProductName1,ProductDeptID"
        ' The expected product order follows ProductName1, a then b then c, not code or
        ' ProductName. That is why P1001 comes before P1000.
        db.Add("products", product, 1000, "P1000", "Fried rice", "b", 30)
        db.Add("products", product, 1001, "P1001", "Pad thai", "a", 31)
        db.Add("products", product, 1002, "P1002", "Green tea", "c", 32)
    End Sub

    Private Shared Function Column(ByVal dt As DataTable, ByVal name As String) As String()
        ' Reads one column from every row as strings, in the order the rows come back.
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(name))).ToArray()
    End Function

    <Fact>
    Public Sub StaffInfoAndShopInfoListLiveStaffAndShops()
        Using db As New Db
            Lay(db)
            Assert.Equal({"ST10", "ST11"}, Column(Info.StaffInfo(db.Util, db.Cnn), "StaffCode"))
            Assert.Equal({"Siam", "Chiang Mai"}, Column(Info.ShopInfo(db.Util, db.Cnn), "ProductLevelName"))
        End Using
    End Sub

    <Fact>
    Public Sub ListOrderStaffAndListStaffRoleFollowShopAccess()
        Using db As New Db
            Lay(db)
            ' A shop lists only staff whose role has access to it. -1 covers every shop in no
            ' fixed order, so the result is sorted before comparing.
            Assert.Equal({"ST10:Anan Boon"}, Column(Info.ListOrderStaff(db.Util, db.Cnn, 2), "stafffullname"))
            Assert.Equal({"ST10:Anan Boon", "ST11:Chai Dee"}, Column(Info.ListOrderStaff(db.Util, db.Cnn, -1), "stafffullname").OrderBy(Function(n) n))
            ' An unknown shop (99) and a shop with no access row (4) both give an empty table, not
            ' an error.
            Assert.Empty(Info.ListOrderStaff(db.Util, db.Cnn, 99).Rows)
            db.Add("productlevel", "ProductLevelID,ProductLevelCode,ProductLevelName", 4, "S03", "Phuket")
            Assert.Empty(Info.ListOrderStaff(db.Util, db.Cnn, 4).Rows)
            ' Roles follow the same staffaccess rule: shop 3 gives only role 2, and -1 gives both
            ' roles.
            Assert.Equal({"Cook"}, Column(Info.ListStaffRole(db.Util, db.Cnn, 3), "StaffRoleName"))
            Assert.Equal({"Cashier", "Cook"}, Column(Info.ListStaffRole(db.Util, db.Cnn, -1), "StaffRoleName").OrderBy(Function(n) n))
        End Using
    End Sub

    <Fact>
    Public Sub SearchesNarrowByShopGroupAndDepartment()
        Using db As New Db
            Lay(db)
            Assert.Equal({"Food"}, Column(Info.SearchProductGroup(db.Util, db.Cnn, 2), "ProductGroupName"))
            ' Shop -1 lists the groups of both shops by name and still leaves out the IsComment
            ' group.
            Assert.Equal({"Drink", "Food"}, Column(Info.SearchProductGroup(db.Util, db.Cnn, -1), "ProductGroupName"))
            ' The second filter is a group ID passed as a string, and "-1" lifts it. Departments
            ' come back sorted by name.
            Assert.Equal({"Noodles", "Rice dishes"}, Column(Info.SearchProductDept(db.Util, db.Cnn, 2, "20"), "ProductDeptName"))
            Assert.Equal({"Noodles", "Rice dishes", "Tea"}, Column(Info.SearchProductDept(db.Util, db.Cnn, -1, "-1"), "ProductDeptName"))
            ' The third filter narrows to one department. "-1" returns every department in the
            ' group.
            Assert.Equal({"P1000"}, Column(Info.SearchProduct(db.Util, db.Cnn, 2, "20", "30"), "ProductCode"))
            Assert.Equal({"P1001", "P1000"}, Column(Info.SearchProduct(db.Util, db.Cnn, 2, "20", "-1"), "ProductCode"))
            Assert.Equal({"P1001", "P1000", "P1002"}, Column(Info.SearchProduct(db.Util, db.Cnn, -1, "-1", "-1"), "ProductCode"))
        End Using
    End Sub

    <Fact>
    Public Sub SearchIpAndBaseGivesTheShopsDatabase()
        Using db As New Db
            Lay(db)
            ' Shop 3's row carries the database name and address laid for it.
            Dim row As DataRow = Info.Search_Ip_And_Base(db.Util, db.Cnn, 3).Rows(0)
            Assert.Equal("cm|cm.local", row("DatabaseName") & "|" & row("IpAddress"))
        End Using
    End Sub
End Class

Public Class GenerateReportTests
    <Fact>
    Public Sub ReportRedeemProductSummaryTablesRedeemedProductsWithASumTotal()
        Using db As New Db
            db.Add("productlevel", "ProductLevelID,ProductLevelCode,ProductLevelName", 2, "S01", "Siam")
            db.Add("productlevel", "ProductLevelID,ProductLevelCode,ProductLevelName", 3, "S02", "Chiang Mai")
            db.Add("products", "ProductID,ProductCode,ProductName", 1000, "P1000", "Mug & Cup <L>")
            db.Add("products", "ProductID,ProductCode,ProductName", 1001, "P1001", "Voucher")
            Const redeem As String = "TransactionID,ComputerID,ShopID,RedeemDate"
            ' Transactions 1 and 2 belong to shop 2 on the start day, transaction 3 to shop 3 on
            ' that day, and transaction 4 to shop 2 after the range ends.
            db.Add("redeempointordertransaction", redeem, 1, 1, 2, New Date(2026, 12, 1))
            db.Add("redeempointordertransaction", redeem, 2, 1, 2, New Date(2026, 12, 1))
            db.Add("redeempointordertransaction", redeem, 3, 1, 3, New Date(2026, 12, 1))
            db.Add("redeempointordertransaction", redeem, 4, 1, 2, New Date(2026, 12, 9))
            Const line As String = "TransactionID,ComputerID,ProductID,Amount,IsCreateVoucherCoupon"
            ' Only transactions 1 and 2 fall in range at shop 2, so P1000 totals 2 + 1000 = 1,002.
            ' The line with IsCreateVoucherCoupon 1 is left out, which keeps Voucher off the
            ' report.
            db.Add("redeempointorderdetail", line, 1, 1, 1000, 2, 0)
            db.Add("redeempointorderdetail", line, 2, 1, 1000, 1000, 0)
            db.Add("redeempointorderdetail", line, 2, 1, 1001, 5, 1)
            db.Add("redeempointorderdetail", line, 3, 1, 1000, 7, 0)
            db.Add("redeempointorderdetail", line, 4, 1, 1000, 9, 0)

            ' The dates go in as quoted SQL literals built by FormatDate. The connection comes
            ' before the utility here, the reverse of the other report classes.
            Dim html As String = New ClsGenerateReport().ReportRedeemProductSummary(db.Cnn, db.Util,
                DbUtilsModule.DbUtils.FormatDate(New Date(2026, 12, 1)), DbUtilsModule.DbUtils.FormatDate(New Date(2026, 12, 2)), 2)
            ' The shop appears as code:name, the product name is HTML-encoded, and the quantity
            ' gets a thousands separator.
            Assert.Contains("<td>S01:Siam</td><td>01 December 2026</td><td>Mug &amp; Cup &lt;L&gt;</td><td style=""text-align:right;"">1,002</td>", html)
            Assert.DoesNotContain("Voucher", html)
            Assert.DoesNotContain("Chiang Mai", html)
            ' With one product in range, the SumTotal cell equals that product's 1,002.
            Assert.Contains("SumTotal :</td><td style=""text-align:right;"">1,002</td>", html)
            Assert.EndsWith("</tbody></table>", html)
        End Using
    End Sub
End Class
