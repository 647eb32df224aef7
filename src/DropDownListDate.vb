Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class DropDownListDate
	''' <summary>
	''' langId 1:EN, 2:EN2TH, 3:TH
	''' </summary>
	''' <param name="langId"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function Year(ByVal langId As Integer, ByVal limitYear As Integer) As List(Of DropDownListDate_Data)
		' Builds limitYear + 1 entries in ascending order, ending at the current year: with
		' limitYear 2 and current year Y, the values are Y-2, Y-1 and Y. Value always holds the
		' plain year, while any langId other than 1 shows the year plus 543. A negative limitYear
		' gives an empty list.
		Dim lstData As List(Of DropDownListDate_Data) = New List(Of DropDownListDate_Data)()
		Dim objData As DropDownListDate_Data
		Dim i As Integer

		Select Case langId
			Case 1
				For i = 0 To limitYear
					objData = New DropDownListDate_Data()
					objData.Text = (Now.Year + i - limitYear).ToString()
					objData.Value = Now.Year + i - limitYear
					lstData.Add(objData)
				Next
			Case 2
				For i = 0 To limitYear
					objData = New DropDownListDate_Data()
					objData.Text = (Now.Year + i - limitYear + 543).ToString()
					objData.Value = Now.Year + i - limitYear
					lstData.Add(objData)
				Next
			Case Else
				For i = 0 To limitYear
					objData = New DropDownListDate_Data()
					objData.Text = (Now.Year + i - limitYear + 543).ToString()
					objData.Value = Now.Year + i - limitYear
					lstData.Add(objData)
				Next
		End Select
		Return lstData
	End Function
	''' <summary>
	''' Values are the month numbers 1 to 12 in every case. langId 1 shows English names, and any
	''' other id shows Thai names.
	''' </summary>
	Public Function Month(ByVal langId As Integer) As List(Of DropDownListDate_Data)
		Dim monthEng As String() = {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"}
		Dim monthValEng As Integer() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12}
		Dim monthThai As String() = {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}
		Dim monthValThai As Integer() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12}
		Dim lstData As List(Of DropDownListDate_Data) = New List(Of DropDownListDate_Data)()
		Dim objData As DropDownListDate_Data

		Select Case langId
			Case 1
				For i = 0 To 11
					objData = New DropDownListDate_Data()
					objData.Text = monthEng(i)
					objData.Value = monthValEng(i)
					lstData.Add(objData)
				Next
			Case 2
				For i = 0 To 11
					objData = New DropDownListDate_Data()
					objData.Text = monthThai(i)
					objData.Value = monthValThai(i)
					lstData.Add(objData)
				Next
			Case Else
				For i = 0 To 11
					objData = New DropDownListDate_Data()
					objData.Text = monthThai(i)
					objData.Value = monthValThai(i)
					lstData.Add(objData)
				Next
		End Select
		Return lstData
	End Function

	''' <summary>
	''' Always returns 31 entries, 1 to 31, whatever the month, so checking a day against its month
	''' is left to the caller.
	''' </summary>
	Public Function Day() As List(Of DropDownListDate_Data)
		Dim lstData As List(Of DropDownListDate_Data) = New List(Of DropDownListDate_Data)()
		Dim objData As DropDownListDate_Data
		For i = 0 To 30
			objData = New DropDownListDate_Data()
			objData.Text = (i + 1).ToString()
			objData.Value = i + 1
			lstData.Add(objData)
		Next
		Return lstData
	End Function
End Class
