''' <summary>
''' Turns a query result DataTable into a two-table DataSet for a checker view, in one of two
''' layouts: a per-product weekday summary or a per-receipt process listing. A public entry point
''' clears the caller's DataSet. A private wrapper then turns any exception into an error string.
''' The header routine reuses or creates the "Show" and "Report" tables and gives both the same
''' column names, and a fill routine copies each source row into both tables. On success both tables
''' hold identical columns and the same rows, with every cell read through ClsFunc.CheckNull1.
''' </summary>
Public Class ClsChecker
    Private Dbutil As New POSMySQL.POSControl.CDBUtil
    Dim Dbutils As New DbUtilsModule.DbUtils
    ''' <summary>
    ''' Supplies CheckNull1, through which both fill routines read every cell value they copy.
    ''' </summary>
    Private ClsFunc As New ClsFunction

    Private Sub PrepareHeader(ByRef Glshow_Checker As DataSet)
        Dim NewDt As New DataTable
        Dim NewRt As New DataTable
        NewDt.TableName = "Show"
        NewRt.TableName = "Report"
        ' Indexing Tables(0) on a DataSet with no tables throws IndexOutOfRangeException, so the
        ' Catch branch is the path that creates both tables for a new set. A set that already has
        ' tables keeps them and is only emptied below.
        Try
            If Glshow_Checker.Tables(0) Is Nothing Then
                Glshow_Checker.Tables.Add(NewDt)
                Glshow_Checker.Tables.Add(NewRt)
            End If
        Catch ex As Exception
            Glshow_Checker.Tables.Add(NewDt)
            Glshow_Checker.Tables.Add(NewRt)
        End Try
        ' Columns are cleared and rebuilt on every call, so a DataSet last filled with the other
        ' layout is reshaped instead of gaining extra columns.
        Glshow_Checker.Tables(0).Columns.Clear()
        Glshow_Checker.Tables(0).Rows.Clear()
        Glshow_Checker.Tables(1).Columns.Clear()
        Glshow_Checker.Tables(1).Rows.Clear()


        ' Order matters here: AddDataChecker writes by position, so index 0 is Code and 9 is
        ' Average. Inserting or reordering a header shifts every copied value into the wrong
        ' column.
        AddTxtHeader(Glshow_Checker, "Code")
        AddTxtHeader(Glshow_Checker, "Name")
        AddTxtHeader(Glshow_Checker, "Monday")
        AddTxtHeader(Glshow_Checker, "Tuesday")
        AddTxtHeader(Glshow_Checker, "Wednesday")
        AddTxtHeader(Glshow_Checker, "Thursday")
        AddTxtHeader(Glshow_Checker, "Friday")
        AddTxtHeader(Glshow_Checker, "Saturday")
        AddTxtHeader(Glshow_Checker, "Sunday")
        AddTxtHeader(Glshow_Checker, "Average")
    End Sub

    Private Sub PrepareHeaderByProducts(ByRef Glshow_Checker As DataSet)
        Dim NewDt As New DataTable
        Dim NewRt As New DataTable
        NewDt.TableName = "Show"
        NewRt.TableName = "Report"
        Try
            If Glshow_Checker.Tables(0) Is Nothing Then
                Glshow_Checker.Tables.Add(NewDt)
                Glshow_Checker.Tables.Add(NewRt)
            End If
        Catch ex As Exception
            Glshow_Checker.Tables.Add(NewDt)
            Glshow_Checker.Tables.Add(NewRt)
        End Try
        Glshow_Checker.Tables(0).Columns.Clear()
        Glshow_Checker.Tables(0).Rows.Clear()
        Glshow_Checker.Tables(1).Columns.Clear()
        Glshow_Checker.Tables(1).Rows.Clear()


        ' AddDataCheckerByProducts writes by these exact names, including the space in "All Qty",
        ' so renaming a header here needs the same change there.
        AddTxtHeader(Glshow_Checker, "ReceiptNumber")
        AddTxtHeader(Glshow_Checker, "TableID")
        AddTxtHeader(Glshow_Checker, "ProductCode")
        AddTxtHeader(Glshow_Checker, "ProductName")
        AddTxtHeader(Glshow_Checker, "All Qty")
        AddTxtHeader(Glshow_Checker, "No")
        AddTxtHeader(Glshow_Checker, "Qty")
        AddTxtHeader(Glshow_Checker, "StartTime")
        AddTxtHeader(Glshow_Checker, "FinishTime")
        AddTxtHeader(Glshow_Checker, "ProcessTime")

    End Sub

    ''' <summary>
    ''' Adds one column of the given name to both tables. The Report copy is Decimal only when
    ''' IntOrString is True; every call here omits it, so both columns are untyped strings. A
    ''' repeated name raises DuplicateNameException from the column collection.
    ''' </summary>
    Private Sub AddTxtHeader(ByRef GlShow As DataSet, ByVal StrTmp As String, Optional ByVal IntOrString As Boolean = False)
        GlShow.Tables(0).Columns.Add(StrTmp)
        If IntOrString = True Then
            GlShow.Tables(1).Columns.Add(StrTmp, GetType(Decimal))
        Else
            GlShow.Tables(1).Columns.Add(StrTmp)
        End If

    End Sub

    Private Sub AddDataChecker(ByVal Dt As DataTable, ByRef GlShow As DataSet)
        Dim RowT As DataRow
        Dim Row2 As DataRow
        ' Each source row becomes one row in each table, so a Dt of 3 rows yields 3 rows in Show
        ' and 3 identical rows in Report.
        For i As Integer = 0 To Dt.Rows.Count - 1
            RowT = GlShow.Tables(0).NewRow
            Row2 = GlShow.Tables(1).NewRow

            Row2(0) = ClsFunc.CheckNull1(Dt, i, "ProductCode")
            RowT(0) = ClsFunc.CheckNull1(Dt, i, "ProductCode")
            Row2(1) = ClsFunc.CheckNull1(Dt, i, "ProductName")
            RowT(1) = ClsFunc.CheckNull1(Dt, i, "ProductName")
            Row2(2) = ClsFunc.CheckNull1(Dt, i, "Monday")
            RowT(2) = ClsFunc.CheckNull1(Dt, i, "Monday")
            ' The source column is read as "Tueday" and written to position 3, under the Tuesday
            ' header.
            Row2(3) = ClsFunc.CheckNull1(Dt, i, "Tueday")
            RowT(3) = ClsFunc.CheckNull1(Dt, i, "Tueday")
            Row2(4) = ClsFunc.CheckNull1(Dt, i, "Wednesday")
            RowT(4) = ClsFunc.CheckNull1(Dt, i, "Wednesday")
            Row2(5) = ClsFunc.CheckNull1(Dt, i, "Thursday")
            RowT(5) = ClsFunc.CheckNull1(Dt, i, "Thursday")
            Row2(6) = ClsFunc.CheckNull1(Dt, i, "Friday")
            RowT(6) = ClsFunc.CheckNull1(Dt, i, "Friday")
            Row2(7) = ClsFunc.CheckNull1(Dt, i, "Saturday")
            RowT(7) = ClsFunc.CheckNull1(Dt, i, "Saturday")
            Row2(8) = ClsFunc.CheckNull1(Dt, i, "Sunday")
            RowT(8) = ClsFunc.CheckNull1(Dt, i, "Sunday")

            ' The source's TotalAverageTime fills position 9, under the Average header.
            Row2(9) = ClsFunc.CheckNull1(Dt, i, "TotalAverageTime")
            RowT(9) = ClsFunc.CheckNull1(Dt, i, "TotalAverageTime")


            ' Rows are added only after every field is set, so a failed read part way leaves that
            ' row out of both tables.
            GlShow.Tables(0).Rows.Add(RowT)
            GlShow.Tables(1).Rows.Add(Row2)

        Next

    End Sub
    Private Sub AddDataCheckerByProducts(ByVal Dt As DataTable, ByRef GlShow As DataSet)
        Dim RowT As DataRow
        Dim Row2 As DataRow
        For i As Integer = 0 To Dt.Rows.Count - 1
            RowT = GlShow.Tables(0).NewRow
            Row2 = GlShow.Tables(1).NewRow

            Row2("ReceiptNumber") = ClsFunc.CheckNull1(Dt, i, "ReceiptNumber")
            RowT("ReceiptNumber") = ClsFunc.CheckNull1(Dt, i, "ReceiptNumber")

            Row2("TableID") = ClsFunc.CheckNull1(Dt, i, "TableID")
            RowT("TableID") = ClsFunc.CheckNull1(Dt, i, "TableID")

            Row2("ProductCode") = ClsFunc.CheckNull1(Dt, i, "ProductCode")
            RowT("ProductCode") = ClsFunc.CheckNull1(Dt, i, "ProductCode")
            Row2("ProductName") = ClsFunc.CheckNull1(Dt, i, "ProductName")
            RowT("ProductName") = ClsFunc.CheckNull1(Dt, i, "ProductName")

            ' Source columns are renamed on the way: TotalAmount goes to All Qty, ProcessNo to No,
            ' and ProcessAmount to Qty.
            Row2("All Qty") = ClsFunc.CheckNull1(Dt, i, "TotalAmount")
            RowT("All Qty") = ClsFunc.CheckNull1(Dt, i, "TotalAmount")

            Row2("No") = ClsFunc.CheckNull1(Dt, i, "ProcessNo")
            RowT("No") = ClsFunc.CheckNull1(Dt, i, "ProcessNo")

            Row2("Qty") = ClsFunc.CheckNull1(Dt, i, "ProcessAmount")
            RowT("Qty") = ClsFunc.CheckNull1(Dt, i, "ProcessAmount")

            Row2("StartTime") = ClsFunc.CheckNull1(Dt, i, "StartTime")
            RowT("StartTime") = ClsFunc.CheckNull1(Dt, i, "StartTime")
            Row2("FinishTime") = ClsFunc.CheckNull1(Dt, i, "FinishTime")
            RowT("FinishTime") = ClsFunc.CheckNull1(Dt, i, "FinishTime")
            Row2("ProcessTime") = ClsFunc.CheckNull1(Dt, i, "ProcessTime")
            RowT("ProcessTime") = ClsFunc.CheckNull1(Dt, i, "ProcessTime")


            GlShow.Tables(0).Rows.Add(RowT)
            GlShow.Tables(1).Rows.Add(Row2)

        Next

    End Sub
    ''' <summary>
    ''' Headers are rebuilt even for an empty Dt, so a caller always gets the column layout. Any
    ''' exception, including a Nothing Dt, becomes False with its message in StrErr. StrErr is left
    ''' untouched on success.
    ''' </summary>
    Private Function Prepare_Header(ByRef StrErr As String, ByRef ReturnDataSet As DataSet, ByRef Dt As DataTable) As Boolean
        Dim rt As Boolean
        Try
            PrepareHeader(ReturnDataSet)
            If Dt.Rows.Count > 0 Then
                AddDataChecker(Dt, ReturnDataSet)
            End If
            rt = True
        Catch ex As Exception
            StrErr = ex.Message
            rt = False
        End Try
        Return (rt)
    End Function
    ''' <summary>
    ''' Same contract as Prepare_Header, applied to the per-receipt process layout.
    ''' </summary>
    Private Function Prepare_HeaderByProducts(ByRef StrErr As String, ByRef ReturnDataSet As DataSet, ByRef Dt As DataTable) As Boolean
        Dim rt As Boolean
        Try
            PrepareHeaderByProducts(ReturnDataSet)
            If Dt.Rows.Count > 0 Then
                AddDataCheckerByProducts(Dt, ReturnDataSet)
            End If
            rt = True
        Catch ex As Exception
            StrErr = ex.Message
            rt = False
        End Try
        Return (rt)
    End Function
    Public Function Prepare_header_checker(ByRef StrErr As String, ByRef ReturnDataSet As DataSet, ByRef Dt As DataTable) As Boolean
        ' Clear drops every table's rows but keeps the tables. It runs before the Try, so a
        ' Nothing ReturnDataSet throws to the caller instead of returning False.
        ReturnDataSet.Clear()

        Dim rt As Boolean
        Try
            rt = Prepare_Header(StrErr, ReturnDataSet, Dt)

        Catch ex As Exception
            StrErr = ex.Message
            rt = False
        End Try
        Return (rt)
    End Function
    Public Function Prepare_header_checkerByProducts(ByRef StrErr As String, ByRef ReturnDataSet As DataSet, ByRef Dt As DataTable) As Boolean
        ' Same precondition as Prepare_header_checker: the DataSet must exist, because Clear runs
        ' outside the Try.
        ReturnDataSet.Clear()

        Dim rt As Boolean
        Try
            rt = Prepare_HeaderByProducts(StrErr, ReturnDataSet, Dt)

        Catch ex As Exception
            StrErr = ex.Message
            rt = False
        End Try
        Return (rt)
    End Function
End Class
