Imports System.Globalization

''' <summary>
''' A month as a table: the month and year as the title, the day names (from the first day of the week) and then a
''' row for each week.
''' </summary>
Public Class TblCalendar

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        MonLst.Items.AddRange(DateTimeFormatInfo.CurrentInfo.MonthNames.Take(12).ToArray)
        MonLst.SelectedIndex = Today.Month - 1
        YrsNum.Value = Today.Year
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim DtmFmt As DateTimeFormatInfo = DateTimeFormatInfo.CurrentInfo
        Dim FstDay As New Date(CInt(YrsNum.Value), MonLst.SelectedIndex + 1, 1)
        ' Blank cells before the first day, so each day falls in its weekday's column.
        Dim DayLst As List(Of String) = Enumerable.Repeat("", (FstDay.DayOfWeek - DtmFmt.FirstDayOfWeek + 7) Mod 7).Concat(
            Enumerable.Range(1, Date.DaysInMonth(FstDay.Year, FstDay.Month)).Select(Function(DayNum) DayNum.ToString)).ToList
        Dim TxtRow As New List(Of List(Of String)) From {Enumerable.Range(0, 7).Select(Function(DayIdx) DtmFmt.AbbreviatedDayNames((DayIdx + DtmFmt.FirstDayOfWeek) Mod 7)).ToList}
        For DayIdx As Integer = 0 To DayLst.Count - 1 Step 7
            TxtRow.Add(DayLst.Skip(DayIdx).Take(7).Concat(Enumerable.Repeat("", 7)).Take(7).ToList)
        Next
        Opacity = 0
        TblCmdUtils.RowsToTable(TxtRow, FstDay.ToString("MMMM yyyy"))
        Close()
    End Sub

End Class
