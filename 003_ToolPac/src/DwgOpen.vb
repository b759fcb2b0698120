Imports System.IO

''' <summary>
''' Lists the drawings of a folder, those open here left out, and hands the ones selected to
''' AppSupport.OpnCol, which DwgOpnFil then opens.
''' </summary>
Public Class DwgOpen

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' Browsing starts in the folder of the current drawing; setting the text fills the list.
        FolPth.Text = SupExtEditor.DwgPath(SupExtEditor.ActEdt)
    End Sub

    Private Sub FolPth_TextChanged(sender As Object, e As EventArgs) Handles FolPth.TextChanged
        FilLst.Items.Clear()
        If Not Directory.Exists(FolPth.Text) Then Exit Sub
        Dim OpnLst As List(Of String) = DwgCmdUtils.OpenDrawings()
        For Each DwgFil As String In Directory.GetFiles(FolPth.Text, "*.dwg").OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase)
            If Not OpnLst.Contains(DwgFil, StringComparer.OrdinalIgnoreCase) Then FilLst.Items.Add(Path.GetFileName(DwgFil))
        Next
    End Sub

    Private Sub FolSel_Click(sender As Object, e As EventArgs) Handles FolSel.Click
        Using FolDlg As New FolderBrowserDialog With {.SelectedPath = FolPth.Text}
            If FolDlg.ShowDialog = DialogResult.OK Then FolPth.Text = FolDlg.SelectedPath
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If FilLst.SelectedItems.Count = 0 Then
            MsgBox("No Drawings Selected", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If
        For Each DwgNam As String In FilLst.SelectedItems
            AppSupport.OpnCol.Add(Path.Combine(FolPth.Text, DwgNam))
        Next
        Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Close()
    End Sub

End Class
