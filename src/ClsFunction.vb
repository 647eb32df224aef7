Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.Page


''' <summary>
''' Helpers for binding DataTables to drop-downs, turning database nulls into empty text or zero,
''' and formatting dates and messages for the page.
''' </summary>
Public Class ClsFunction

    ''' <summary>
    ''' Sets how AddDataTableIntoCbo and AddDataTableIntoCboField read List: Index means a position
    ''' among the items, and Value means an item value to match.
    ''' </summary>
    Public Enum _TypeList
        Index = 1
        Value = 2
    End Enum

    ''' <summary>
    ''' Rebinds Cbo from Dt, may put a "-- All --" item with value "-1" at the top, then preselects
    ''' an item. List is text compared numerically with -1, so it must hold a number, and -1 or less
    ''' leaves the selection alone. The All item takes position 0, so with AddAll an Index of "2"
    ''' picks the second data row; without AddAll it picks the third.
    ''' </summary>
    Public Sub AddDataTableIntoCbo(ByVal Dt As DataTable, ByRef Cbo As System.Web.UI.WebControls.DropDownList, ByVal TxtField As String, ByVal IDField As String, ByVal List As String, Optional ByVal AddAll As Boolean = False, Optional ByVal TypeList As _TypeList = _TypeList.Index)
        Cbo.Items.Clear()
        Cbo.DataTextField = TxtField
        Cbo.DataValueField = IDField
        Cbo.DataSource = Dt
        Cbo.DataBind()
        If AddAll = True Then
            AddFieldDataInCbo(Cbo, "-- All --", "-1", 0, False)
        End If
        If Cbo.Items.Count > 0 Then
            If List > -1 Then
                Select Case TypeList
                    Case _TypeList.Index
                        Cbo.SelectedIndex = List
                    Case _TypeList.Value
                        Cbo.SelectedValue = List
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Follows the same steps as AddDataTableIntoCbo, but the top item shows TitleField and is
    ''' added unless AddAll is passed as False.
    ''' </summary>
    Public Sub AddDataTableIntoCboField(ByVal Dt As DataTable, ByRef Cbo As System.Web.UI.WebControls.DropDownList, ByVal TxtField As String, ByVal IDField As String, ByVal List As String, ByVal TitleField As String, Optional ByVal AddAll As Boolean = True, Optional ByVal TypeList As _TypeList = _TypeList.Index)
        Cbo.Items.Clear()
        Cbo.DataTextField = TxtField
        Cbo.DataValueField = IDField
        Cbo.DataSource = Dt
        Cbo.DataBind()
        If AddAll = True Then
            AddFieldDataInCbo(Cbo, TitleField, "-1", 0, False)
        End If
        If Cbo.Items.Count > 0 Then
            If List > -1 Then
                Select Case TypeList
                    Case _TypeList.Index
                        Cbo.SelectedIndex = List
                    Case _TypeList.Value
                        Cbo.SelectedValue = List
                End Select
            End If
        End If
    End Sub
    Public Sub AddFieldDataInCbo(ByRef Cbo As System.Web.UI.WebControls.DropDownList, ByVal TxtField As String, ByVal Id As String, ByVal Pos As Integer, ByVal SetFirst As Boolean)
        ' Inserting a string makes an item whose value equals its text, so the next line replaces
        ' that value with Id.
        Cbo.Items.Insert(Pos, TxtField)
        Cbo.Items(Pos).Value = Id
        ' SetFirst always selects index 0, even when Pos places the new item somewhere else.
        If SetFirst = True Then
            Cbo.SelectedIndex = 0
        End If
    End Sub

    Public Function CheckNull(ByVal Dr As DataRow, ByVal Field As String) As String
        If IsDBNull(Dr(Field)) = True Then
            Return ""
        Else
            Return Dr(Field)
        End If
    End Function
    ''' <summary>
    ''' Any value that passes IsNumeric is reformatted, for example 1234.5 becomes "1,234.50".
    ''' Numeric-looking text such as the code "007" also comes back as "7.00".
    ''' </summary>
    Public Function CheckNull(ByVal dt As DataTable, ByVal Row As Integer, ByVal Field As String) As String
        If IsDBNull(dt.Rows(Row)(Field)) Then
            Return ""
        Else
            If IsNumeric(dt.Rows(Row)(Field)) Then
                Return Format(CDec(dt.Rows(Row)(Field)), "#,##0.00")
            Else
                Return dt.Rows(Row)(Field)
            End If
        End If
    End Function
    Public Function CheckNull(ByVal iObject As Object) As Decimal
        If IsDBNull(iObject) Then
            Return 0
        Else
            Return CDec(iObject)
        End If
    End Function
    Public Function CheckNull1(ByVal dt As DataTable, ByVal Row As String, ByVal field As String) As String
        If IsDBNull(dt.Rows(CInt(Row))(field)) Then
            Return ""
        Else
            Return dt.Rows(CInt(Row))(field)
        End If
    End Function
    ''' <summary>
    ''' Each single quote is doubled so the text can sit inside a single-quoted SQL literal, e.g.
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Public Shared Function Check_For_Insert(ByVal Str As String) As String
        Str = Str.Replace("'", "''")
        Return Str
    End Function
    ''' <summary>
    ''' Builds "MM / dd / yyyy". A year above 2500 is shifted down by 543, so 2566 prints as 2023,
    ''' while 2023 passes through unchanged.
    ''' </summary>
    Public Function CheckDate(ByVal iDate As Date) As String
        Dim Y As Integer = iDate.Year
        If Y > 2500 Then Y = Y - 543
        Return Format(iDate.Month, "00") & " / " & Format(iDate.Day, "00") & " / " & CStr(Y)
    End Function
    Public Sub MessageBox(ByVal msg As String, ByVal page As Object)
        ' The call is late-bound on page. Because the key "OnLoad" is fixed, ASP.NET ignores a
        ' second registration with that key on the same page in one request.
        ' JavaScriptStringEncode escapes quotes and line breaks inside msg.
        page.RegisterClientScriptBlock("OnLoad", "<SCRIPT>alert('" & HttpUtility.JavaScriptStringEncode(msg) & "');</SCRIPT>")
    End Sub
End Class
