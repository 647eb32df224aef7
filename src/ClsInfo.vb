Imports POSMySQL.POSControl
Imports System.Data
Imports MySql.Data
Imports MySql.Data.MySqlClient

Public Class ClsInfo
#Region "AutoCompleteField"
    ''' <summary>
    ''' Returns all columns of each staff row that is not flagged deleted.
    ''' </summary>
    Public Function StaffInfo(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
        Return objDB.List("Select * From Staffs  where deleted=0", objCnn)
    End Function
    Public Function ShopInfo(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
        ' A shop is a product level with Isshop set that is not deleted; levels with id 1 or below
        ' are left out.
        Return objDB.List("Select * From ProductLevel Where deleted=0 And Isshop=1 and productlevelid >1", objCnn)
    End Function
#End Region
#Region "CheckAccessGroup   Staff"
    ''' <summary>
    ''' ใช้เช็คพนักงานขาย ที่สามารถtagร้านนั้นๆได้ 
    ''' </summary>
    ''' <param name="objDB"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="ProductlevelID"></param>
    ''' <returns></returns>
    ''' <remarks>เอาพนักงานของที่ตัวเองสังกัด******</remarks>
    Public Function ListOrderStaff(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal ProductlevelID As Integer) As DataTable
        ' Runs three queries in order: the active shops (one shop, or all when ProductlevelID is
        ' -1), then the roles with access to those shops, then the undeleted staff in those roles
        ' with access to the same shops.
        Dim DtProductLevel As New DataTable
        Dim DtStaffRole As New DataTable
        Dim strProductLevel As String = ""
        Dim StaffRoleID As String = ""
        Dim StrSql As String = "Select * From ProductLevel Where deleted=0 And Isshop=1 and productlevelid >1"
        If ProductlevelID <> -1 Then
            StrSql &= " and Productlevelid=" & ProductlevelID
        End If
        DtProductLevel = objDB.List(StrSql, objCnn)
        For i = 0 To DtProductLevel.Rows.Count - 1
            If strProductLevel = "" Then
                ' Ids are joined with commas for the IN lists below, e.g. shops 3 and 7 give
                ' "3,7".
                strProductLevel = DtProductLevel.Rows(i)("Productlevelid")
            Else
                strProductLevel &= "," & DtProductLevel.Rows(i)("Productlevelid")
            End If
        Next
        ' When no shop is found, "NULL" keeps the IN list valid SQL. Nothing equals NULL, so the
        ' later queries return no rows.
        If strProductLevel = "" Then strProductLevel = "NULL"
        StrSql = "Select a.StaffRoleID,a.StaffRoleName From Staffrole a,StaffAccess b,ProductLevel c Where a.StaffRoleID = b.StaffRoleID And b.ProductLevelID = c.ProductLevelID And a.Deleted=0 And c.ProductLevelID in (" & strProductLevel & ")"
        StrSql &= " Group By a.StaffRoleID,a.StaffRoleName"

        DtStaffRole = objDB.List(StrSql, objCnn)
        For i = 0 To DtStaffRole.Rows.Count - 1
            If StaffRoleID = "" Then
                StaffRoleID = DtStaffRole.Rows(i)("StaffRoleID")
            Else
                StaffRoleID &= "," & DtStaffRole.Rows(i)("StaffRoleID")
            End If
        Next
        ' Roles get the same treatment: finding no role yields an empty staff list rather than a
        ' syntax error.
        If StaffRoleID = "" Then StaffRoleID = "NULL"
        StrSql = "Select s.StaffID,s.StaffCode,s.StaffFirstName,s.StaffLastName,concat(s.staffcode,':',s.stafffirstname,' ',s.stafflastname)as stafffullname From Staffrole a,StaffAccess b,ProductLevel c, Staffs s Where a.StaffRoleID = b.StaffRoleID And b.ProductLevelID = c.ProductLevelID And a.StaffRoleID=s.StaffRoleID And a.Deleted=0 And s.Deleted=0 And a.StaffRoleID in(" & StaffRoleID & ") And c.ProductlevelID in(" & strProductLevel & ")"
        ' Grouping by StaffID makes a staff member whose role reaches several shops appear only
        ' once.
        StrSql &= " Group By s.StaffID"
        Return objDB.List(StrSql, objCnn)
    End Function

    ''' <summary>
    ''' Lists the roles that have access to a shop, optionally for one shop only. Grouping by role
    ''' gives one row per role, so with -1 a role linked to several shops appears once and shows
    ''' only one of those shops.
    ''' </summary>
    Public Function ListStaffRole(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal ProductLevelID As Integer) As DataTable
        Dim StrSql As String = "Select c.ProductLevelID,c.ProductLevelName,a.StaffRoleID,a.StaffRoleName From Staffrole a,StaffAccess b,ProductLevel c Where a.StaffRoleID = b.StaffRoleID And b.ProductLevelID = c.ProductLevelID And a.Deleted=0"
        If ProductLevelID <> -1 Then
            StrSql &= " And c.ProductLevelID=" & ProductLevelID
        End If
        StrSql &= " Group By a.StaffRoleID,a.StaffRoleName"
        Return objDB.List(StrSql, objCnn)
    End Function
#End Region

    ''' <summary>
    ''' Returns undeleted product groups that are not comment groups, sorted by name. Any negative
    ''' ShopID covers all shops.
    ''' </summary>
    Public Function SearchProductGroup(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal ShopID As Integer) As DataTable
        Dim Str As String = "select ProductGroupID,ProductGroupCode,ProductGroupName,ProductLevelID from productgroup " & _
        " where deleted = 0 and IsComment =0"
        If ShopID > -1 Then
            Str &= " and ProductLevelID=" & ShopID
        End If
        Str &= " order by Productgroupname"
        Return objDB.List(Str, objCnn)
    End Function
    Public Function SearchProductDept(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal ShopID As Integer, ByVal ProductGroupID As String) As DataTable
        Dim Str As String = "select pd.ProductDeptID,pd.ProductDeptCode,pd.ProductDeptName from productdept pd, productgroup pg where pg.productgroupid = pd.productgroupid And pd.deleted = 0 And pg.deleted = 0 "
        ' ProductGroupID is text compared numerically. A group id overrides the shop id, and
        ' ShopID applies only when the group is -1.
        If ProductGroupID > -1 Then
            Str &= " and pg.ProductGroupID=" & ProductGroupID
        ElseIf ShopID > -1 Then
            Str &= " and pg.ProductLevelID=" & ShopID
        End If
        Str &= " order by pd.productdeptname"
        Return objDB.List(Str, objCnn)
    End Function
    Public Function SearchProduct(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal ShopID As Integer, ByVal ProductGroupID As String, ByVal ProductDeptID As String) As DataTable
        Dim Str As String = "select p.ProductID,p.ProductCode,p.ProductName from products p, productdept pd, productgroup pg " & _
        "where p.Deleted = 0 And p.ProductDeptID = pd.ProductDeptID And pd.Deleted = 0 And pd.ProductGroupID = pg.ProductGroupID And pg.Deleted = 0"
        ' The most specific filter wins: department, then group, then shop. With all three at -1,
        ' every undeleted product is listed. Sorting uses ProductName1, not the ProductName column
        ' that is returned.
        If ProductDeptID > -1 Then
            Str &= " and pd.productdeptid=" & ProductDeptID
        ElseIf ProductGroupID > -1 Then
            Str &= " and pg.ProductGroupID=" & ProductGroupID
        ElseIf ShopID > -1 Then
            Str &= " and pg.ProductLevelID=" & ShopID
        End If
        Str &= " order by p.ProductName1"
        Return objDB.List(Str, objCnn)
    End Function
    Public Function Search_Ip_And_Base(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal ProLevelID As Integer) As DataTable
        ' Returns the DatabaseName and IpAddress of one product level; an unknown id gives an
        ' empty table.
        Dim Str As String = "select DatabaseName,IpAddress  From  ProductLevel   where(ProductLevelID =" & ProLevelID & ")"
        Return objDB.List(Str, objCnn)
    End Function
End Class
