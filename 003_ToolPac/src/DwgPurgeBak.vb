Imports System.IO

''' <summary>
''' Deletes the backup (*.bak) and autosave (*.sv$) files of a folder, and of its subfolders when
''' asked. The choices are kept for the next time.
''' </summary>
Public Class DwgPurgeBak

    ''' <summary>
    ''' Registry key under "ToolPac" for the three check boxes.
    ''' </summary>
    Private ObjKey As String = "DwgPurBak"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        FolPth.Text = SupExtEditor.DwgPath(SupExtEditor.ActEdt)
        ' On the first run, backups are checked and autosaves and subfolders are not.
        PurBak.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "PurBak", True)
        PurSav.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "PurSav", False)
        SubFol.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "SubFol", False)
    End Sub

    ''' <summary>
    ''' The choices are stored on every close, whether or not Accept ran.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "PurBak", PurBak.Checked)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "PurSav", PurSav.Checked)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "SubFol", SubFol.Checked)
    End Sub

    Private Sub FolSel_Click(sender As Object, e As EventArgs) Handles FolSel.Click
        Using FolDlg As New FolderBrowserDialog With {.SelectedPath = FolPth.Text}
            If FolDlg.ShowDialog = DialogResult.OK Then FolPth.Text = FolDlg.SelectedPath
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not Directory.Exists(FolPth.Text) Then
            MsgBox("Folder Not Found!", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If
        Dim PatLst As New List(Of String)
        ' With neither type checked, the list stays empty, nothing is deleted and "0 File(s)
        ' Purged!" is shown.
        If PurBak.Checked Then PatLst.Add("*.bak")
        If PurSav.Checked Then PatLst.Add("*.sv$")
        ' AllDirectories searches every subfolder below the chosen one.
        Dim SrcOpt As SearchOption = If(SubFol.Checked, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)
        Dim PurQty As Integer = 0
        For Each PatStr As String In PatLst
            ' With a three-letter extension pattern, Directory.GetFiles also returns longer
            ' extensions that start with it, such as ".bak1".
            For Each BakFil As String In Directory.GetFiles(FolPth.Text, PatStr, SrcOpt)
                File.Delete(BakFil)
                PurQty += 1
            Next
        Next
        ' The count covers both patterns together.
        MsgBox(PurQty.ToString & " File(s) Purged!", MsgBoxStyle.Information, Me.Text)
        Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Close()
    End Sub

End Class
