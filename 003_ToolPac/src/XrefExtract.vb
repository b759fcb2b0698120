Imports System.IO

''' <summary>Copies the drawing files of the checked external references into a folder; files already there are kept.</summary>
Public Class XrefExtract

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' Lists the drawing's external references by name for checking.
        XrfLst.Items.AddRange(XrfCmdUtils.XrefNames(SupExtDatabase.ActDbs).ToArray)
        ' The last used folder is restored from the registry.
        FolNam.Text = GenRegistry.RegGetValue("ToolPac", "XrfExtMul", "FolNam", "")
        ' With nothing to copy, Accept stays disabled.
        Accept.Enabled = XrfLst.Items.Count > 0
    End Sub

    Private Sub Browse_Click(sender As Object, e As EventArgs) Handles Browse.Click
        Using FolDia As New FolderBrowserDialog With {.SelectedPath = FolNam.Text}
            If FolDia.ShowDialog(Me) = DialogResult.OK Then FolNam.Text = FolDia.SelectedPath
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If XrfLst.CheckedItems.Count = 0 OrElse Not Directory.Exists(FolNam.Text) Then MsgBox("Check References and Folder!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' The folder is saved only after it has been checked to exist.
        GenRegistry.RegPutValue("ToolPac", "XrfExtMul", "FolNam", FolNam.Text)
        Dim ExtQty As Integer = 0
        For Each XrfNam As String In XrfLst.CheckedItems
            ' The copy keeps the source's file name, so of two references to same-named files in
            ' different folders, the second is skipped.
            Dim XrfFil As String = XrfCmdUtils.XrefFile(XrfNam), NewFil As String = Path.Combine(FolNam.Text, Path.GetFileName(XrfFil))
            If Not File.Exists(XrfFil) Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Skipped, Drawing Missing: " & XrfFil)
            ElseIf File.Exists(NewFil) Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Skipped, File Exists: " & NewFil)
            Else
                ' File.Copy would fail on an existing target, which the check above already rules
                ' out.
                File.Copy(XrfFil, NewFil) : ExtQty += 1
            End If
        Next
        ' ExtQty counts only files actually copied.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & ExtQty & " Drawing(s) Extracted")
        Close()
    End Sub

End Class
