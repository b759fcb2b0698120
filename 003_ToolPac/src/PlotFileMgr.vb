Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' GenPltFil: the plot files (.plt, .plo, .pdf, .dwf, .dwfx) of a folder, the drawing's folder at first and then the
''' last one used; the selected files can be deleted, or one of them renamed to the new name given.
''' </summary>
Public Class PlotFileMgr
    ''' <summary>
    ''' Registry section (under "ToolPac") where the plot folder is kept between sessions.
    ''' </summary>
    Private ObjKey As String = "GenPltFil"
    ''' <summary>
    ''' Kept in lower case because each file's extension is lowered before the lookup, so ".PDF" and
    ''' ".pdf" both match.
    ''' </summary>
    Private ExtLst As String() = {".plt", ".plo", ".pdf", ".dwf", ".dwfx"}

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' DWGPREFIX is the default only when no folder is stored yet; setting Text raises
        ' TextChanged, which fills the file list.
        PltDir.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "PltDir", CStr(Core.Application.GetSystemVariable("DWGPREFIX")))
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "PltDir", PltDir.Text)
    End Sub

    Private Sub PltDir_TextChanged(sender As Object, e As EventArgs) Handles PltDir.TextChanged
        ' Clearing first means a folder that does not exist leaves the list empty rather than
        ' stale.
        FilLst.Items.Clear()
        If Not Directory.Exists(PltDir.Text) Then Exit Sub
        ' Only bare file names are listed, sorted by name, so delete and rename rebuild full paths
        ' from PltDir.Text.
        FilLst.Items.AddRange(Directory.GetFiles(PltDir.Text).Where(Function(FilNam) ExtLst.Contains(Path.GetExtension(FilNam).ToLowerInvariant)).Select(Function(FilNam) Path.GetFileName(FilNam)).OrderBy(Function(FilNam) FilNam).ToArray)
    End Sub

    Private Sub FilDel_Click(sender As Object, e As EventArgs) Handles FilDel.Click
        If FilLst.SelectedItems.Count = 0 Then MsgBox("No Plot File Selected!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        For Each FilNam As String In FilLst.SelectedItems
            File.Delete(Path.Combine(PltDir.Text, FilNam))
        Next
        ' SelectedItems still holds the deleted names here, so the count is taken before the
        ' refresh below clears the list.
        EchoString(ActEdt, "DS> " & FilLst.SelectedItems.Count & " Plot File(s) Deleted")
        PltDir_TextChanged(sender, e)
    End Sub

    Private Sub FilRen_Click(sender As Object, e As EventArgs) Handles FilRen.Click
        If FilLst.SelectedItems.Count <> 1 OrElse NewNam.Text.Trim = "" Then MsgBox("Select One Plot File And Give Its New Name!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Dim NewPth As String = Path.Combine(PltDir.Text, NewNam.Text.Trim)
        ' File.Move throws on an existing target, so it is checked first; the name is used as
        ' typed, and without a plot extension the renamed file drops out of the refreshed list.
        If File.Exists(NewPth) Then MsgBox("File Exists: " & NewNam.Text.Trim, MsgBoxStyle.Exclamation, Text) : Exit Sub
        File.Move(Path.Combine(PltDir.Text, CStr(FilLst.SelectedItem)), NewPth)
        EchoString(ActEdt, "DS> Plot File Renamed: " & CStr(FilLst.SelectedItem) & " -> " & NewNam.Text.Trim)
        PltDir_TextChanged(sender, e)
    End Sub

End Class
