Imports System.IO

''' <summary>
''' Renames the listed drawing files: in each name the Find text (any case) becomes the Replace text, and the prefix
''' and suffix are added; the drawing's backup file follows it.
''' </summary>
Public Class DwgRenFiles
    ''' <summary>
    ''' Registry key under "ToolPac" for the four text boxes.
    ''' </summary>
    Private ObjKey As String = "DwgRenFil"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' Each box's control name serves as its registry value name, with empty text the first
        ' time.
        For Each RenBox As TextBox In {FndTxt, RepTxt, PreTxt, SufTxt}
            RenBox.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, RenBox.Name, "")
        Next
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        For Each RenBox As TextBox In {FndTxt, RepTxt, PreTxt, SufTxt}
            GenRegistry.RegPutValue("ToolPac", ObjKey, RenBox.Name, RenBox.Text)
        Next
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If DwgLst.PrcLst.Rows.Count = 0 Then MsgBox("Nothing to Do!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        For Each WrkRow As DataGridViewRow In DwgLst.PrcLst.Rows
            Dim DwgFil As String = CStr(WrkRow.Cells(0).Value)
            ' The skip check runs first. Its reason, if any, takes precedence over every later
            ' check.
            Dim MsgTxt As String = DwgSideDb.DwgSkip(DwgFil, True)
            ' "Plan-Old" with Find "old", Replace "New", prefix "A-" gives "A-Plan-New.dwg".
            Dim NewNam As String = PreTxt.Text & If(FndTxt.Text = "", Path.GetFileNameWithoutExtension(DwgFil), Replace(Path.GetFileNameWithoutExtension(DwgFil), FndTxt.Text, RepTxt.Text, , , CompareMethod.Text)) & SufTxt.Text
            ' The folder and extension stay the same; only the name part changes.
            Dim NewFil As String = Path.Combine(Path.GetDirectoryName(DwgFil), NewNam & Path.GetExtension(DwgFil))
            If MsgTxt = "" AndAlso NewFil = DwgFil Then MsgTxt = "Skipped, Name Unchanged"
            ' An empty result can only come from a Replace that removes the whole name when no
            ' prefix or suffix is given.
            If MsgTxt = "" AndAlso (NewNam.IndexOfAny(Path.GetInvalidFileNameChars) >= 0 OrElse NewNam = "") Then MsgTxt = "Skipped, Invalid File Name!"
            ' An existing file is never overwritten. The row is skipped instead.
            If MsgTxt = "" AndAlso File.Exists(NewFil) Then MsgTxt = "Skipped, File Name in Use!"
            If MsgTxt = "" Then
                File.Move(DwgFil, NewFil)
                ' The .bak file moves with the drawing only when one exists and none exists under
                ' the new name; otherwise it stays where it is.
                If File.Exists(Path.ChangeExtension(DwgFil, "bak")) AndAlso Not File.Exists(Path.ChangeExtension(NewFil, "bak")) Then File.Move(Path.ChangeExtension(DwgFil, "bak"), Path.ChangeExtension(NewFil, "bak"))
                ' The row now holds the new path, so a later run in this form works on the renamed
                ' file.
                WrkRow.Cells(0).Value = NewFil
                MsgTxt = "Renamed from " & Path.GetFileName(DwgFil)
            End If
            WrkRow.Cells(3).Value = MsgTxt
        Next
    End Sub

End Class
