Imports System.IO

''' <summary>
''' Redefines the checked blocks of the drawing, each from the drawing file of its name in the folder given;
''' a block with no such file is reported and left as it is.
''' </summary>
Public Class BlkRedefine
    Private ObjKey As String = "BlkRedPro"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        FolNam.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "FolNam", SupExtEditor.DwgPath(SupExtEditor.ActEdt))
        BlkLst.Items.AddRange(SupExtDatabase.BlockList(SupExtDatabase.ActDbs, False, False).ToArray)
    End Sub

    Private Sub FolBrw_Click(sender As Object, e As EventArgs) Handles FolBrw.Click
        Using FolDlg As New FolderBrowserDialog With {.SelectedPath = FolNam.Text}
            If FolDlg.ShowDialog = DialogResult.OK Then FolNam.Text = FolDlg.SelectedPath
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If BlkLst.CheckedItems.Count = 0 Then MsgBox("No Block Checked!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FolNam", FolNam.Text)
        Dim RedQty As Integer = 0
        For Each BlkNam As String In BlkLst.CheckedItems
            Dim DwgFil As String = Path.Combine(FolNam.Text, BlkNam & ".dwg")
            If BlkCmdUtils.RedefineFrom(BlkNam, DwgFil) Then RedQty += 1 Else SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Drawing File Missing: " & DwgFil)
        Next
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & RedQty & " block(s) redefined.")
        DialogResult = DialogResult.OK
    End Sub

End Class
