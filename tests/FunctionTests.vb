Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Xunit

Public Class FunctionTests
    Private ReadOnly Func As New ClsFunction

    ''' <summary>
    ''' Both columns are untyped, so the IDs are strings and the selection value passed to the combo
    ''' fills is matched as text.
    ''' </summary>
    Private Shared Function Shops() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("ShopID")
        dt.Columns.Add("ShopName")
        dt.Rows.Add("2", "Siam")
        dt.Rows.Add("3", "Chiang Mai")
        Return dt
    End Function

    <Fact>
    Public Sub AddDataTableIntoCboSelectsByIndexOrByValue()
        Dim cbo As New DropDownList
        ' "1" is read as an index here. True puts "-- All --" with value -1 first, so index 1
        ' falls on Siam.
        Func.AddDataTableIntoCbo(Shops(), cbo, "ShopName", "ShopID", "1", True)
        Assert.Equal({"-- All --|-1", "Siam|2", "Chiang Mai|3"}, cbo.Items.Cast(Of ListItem).Select(Function(i) i.Text & "|" & i.Value))
        Assert.Equal("Siam", cbo.SelectedItem.Text)

        ' With _TypeList.Value, "3" is matched against item values instead. False leaves out the
        ' All item, and the list is rebuilt rather than appended, leaving 2 items.
        Func.AddDataTableIntoCbo(Shops(), cbo, "ShopName", "ShopID", "3", False, ClsFunction._TypeList.Value)
        Assert.Equal(2, cbo.Items.Count)
        Assert.Equal("Chiang Mai", cbo.SelectedItem.Text)
    End Sub

    <Fact>
    Public Sub AddDataTableIntoCboFieldPutsTheTitleFirst()
        Dim cbo As New DropDownList
        ' The title text is given by the caller but still takes value -1 and goes first. "2" then
        ' selects Siam by value.
        Func.AddDataTableIntoCboField(Shops(), cbo, "ShopName", "ShopID", "2", "-- Shop --", True, ClsFunction._TypeList.Value)
        Assert.Equal("-- Shop --|-1", cbo.Items(0).Text & "|" & cbo.Items(0).Value)
        Assert.Equal("Siam", cbo.SelectedItem.Text)
    End Sub

    <Fact>
    Public Sub AddFieldDataInCboInsertsAndSelectsTheFirstItem()
        Dim cbo As New DropDownList
        Func.AddDataTableIntoCbo(Shops(), cbo, "ShopName", "ShopID", "1")
        ' The item is inserted at index 1. True selects index 0, not the new item.
        Func.AddFieldDataInCbo(cbo, "None", "0", 1, True)
        Assert.Equal({"Siam", "None", "Chiang Mai"}, cbo.Items.Cast(Of ListItem).Select(Function(i) i.Text))
        Assert.Equal(0, cbo.SelectedIndex)
    End Sub

    <Fact>
    Public Sub NullSafeReadsQuoteDoublingAndDates()
        Dim dt As New DataTable
        dt.Columns.Add("Name")
        dt.Columns.Add("Price", GetType(Decimal))
        dt.Rows.Add("Rice", 1234.5D)
        dt.Rows.Add(DBNull.Value, DBNull.Value)
        dt.Rows.Add("1234.5", DBNull.Value)
        Assert.Equal({"Rice", ""}, {Func.CheckNull(dt.Rows(0), "Name"), Func.CheckNull(dt.Rows(1), "Name")})
        ' The table-and-index overload gives a Decimal cell thousands separators and two decimals,
        ' so 1234.5 becomes "1,234.50". Text that holds a number, such as "1234.5", is formatted
        ' the same way, and DBNull gives "".
        Assert.Equal({"1,234.50", "Rice", "", "1,234.50"}, {Func.CheckNull(dt, 0, "Price"), Func.CheckNull(dt, 0, "Name"), Func.CheckNull(dt, 1, "Price"), Func.CheckNull(dt, 2, "Name")})
        ' For a single value, DBNull reads as 0.
        Assert.Equal({1234.5D, 0D}, {Func.CheckNull(dt.Rows(0)("Price")), Func.CheckNull(dt.Rows(1)("Price"))})
        ' CheckNull1 takes the row index as a string.
        Assert.Equal({"Rice", ""}, {Func.CheckNull1(dt, "0", "Name"), Func.CheckNull1(dt, "1", "Name")})
        ' Each single quote is doubled so that the text can sit inside a SQL string literal.
        Assert.Equal("O''Neil''s", ClsFunction.Check_For_Insert("O'Neil's"))
        ' The output is day / month / year with spaces around the slashes. A year given 543 higher
        ' comes out as the same date.
        Assert.Equal({"03 / 07 / 2026", "03 / 07 / 2026"}, {Func.CheckDate(New Date(2026, 3, 7)), Func.CheckDate(New Date(2569, 3, 7))})
    End Sub

    <Fact>
    Public Sub MessageBoxRegistersAnAlertOnThePage()
        Dim page As New Page
        Func.MessageBox("Saved", page)
        ' The alert is registered on the page under the key "OnLoad".
        Assert.True(page.IsClientScriptBlockRegistered("OnLoad"))

        Dim scripts As New ScriptPage
        ' A plain object that only has a RegisterClientScriptBlock method receives the script,
        ' which lets the test read the exact text.
        Func.MessageBox("Can't save", scripts)
        Assert.Equal("<SCRIPT>alert('Can\u0027t save');</SCRIPT>", scripts.Script)
    End Sub

    ''' <summary>Keeps the script that MessageBox registers, where a Page would.</summary>
    Public Class ScriptPage
        Public Script As String
        ''' <summary>
        ''' Keeps only the last script passed in and ignores the key.
        ''' </summary>
        Public Sub RegisterClientScriptBlock(ByVal key As String, ByVal script As String)
            Me.Script = script
        End Sub
    End Class
End Class

Public Class DropDownListDateTests
    Private ReadOnly Lists As New DropDownListDate

    <Fact>
    Public Sub YearListsTheYearsUpToNowInEnglishOrBuddhistYears()
        Dim y As Integer = Now.Year
        ' The first argument picks the year style and the second how many years before now to
        ' include, with the current year last. Style 1 shows plain years. Style 2 shows text 543
        ' above the value, and the value stays the plain year.
        Assert.Equal({(y - 2) & "|" & (y - 2), (y - 1) & "|" & (y - 1), y & "|" & y}, Lists.Year(1, 2).Select(Function(d) d.Text & "|" & d.Value))
        Assert.Equal({(y + 542) & "|" & (y - 1), (y + 543) & "|" & y}, Lists.Year(2, 1).Select(Function(d) d.Text & "|" & d.Value))
        ' With 0 years back, only the current year is listed, and style 3 shows its text 543 above
        ' the plain year.
        Assert.Equal((y + 543).ToString(), Lists.Year(3, 0).Single().Text)
    End Sub

    <Fact>
    Public Sub MonthNamesTheMonthsInEnglishOrThai()
        ' Values run from 1 to 12 in calendar order. Style 1 gives English names and style 2 gives
        ' Thai names.
        Assert.Equal({"January|1", "February|2"}, Lists.Month(1).Take(2).Select(Function(d) d.Text & "|" & d.Value))
        Assert.Equal({"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"},
                     Lists.Month(2).Select(Function(d) d.Text))
        ' Style 3 still lists twelve months ending at value 12.
        Assert.Equal(12, Lists.Month(3).Last().Value)
    End Sub

    <Fact>
    Public Sub DayListsOneToThirtyOne()
        ' The list always holds 1 to 31, whatever the month, and the text matches the value.
        Assert.Equal(Enumerable.Range(1, 31), Lists.Day().Select(Function(d) d.Value))
        Assert.Equal("31", Lists.Day().Last().Text)
    End Sub
End Class
