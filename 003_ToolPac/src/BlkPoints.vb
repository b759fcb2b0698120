Imports System.IO

''' <summary>
''' Picks one of the point symbols (north points and the like), the drawings in the Data folder beside the plug-in: OK leaves its name
''' in DiaRes for the command to insert.
''' </summary>
Public Class BlkPoints
    Private ObjKey As String = "BlkInsPts"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Dim DatDir As String = Path.Combine(My.Application.Info.DirectoryPath, "Data")
        If Directory.Exists(DatDir) Then
            PntLst.Items.AddRange(Directory.GetFiles(DatDir, "*.dwg").Select(Function(DwgFil) Path.GetFileNameWithoutExtension(DwgFil)).OrderBy(Function(PntNam) PntNam).ToArray)
        End If
        PntLst.SelectedIndex = PntLst.FindStringExact(GenRegistry.RegGetValue("ToolPac", ObjKey, "PntNam", ""))
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click, PntLst.DoubleClick
        If PntLst.SelectedIndex < 0 Then MsgBox("Select a Symbol!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        DiaRes = PntLst.Text
        GenRegistry.RegPutValue("ToolPac", ObjKey, "PntNam", DiaRes)
        DialogResult = DialogResult.OK
    End Sub

End Class
