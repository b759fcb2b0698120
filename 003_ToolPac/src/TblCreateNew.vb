''' <summary>A new empty table: as many rows and columns as asked, the title in the first row when one is given.</summary>
Public Class TblCreateNew
    Private ObjKey As String = "TblMakNew"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        RowNum.Value = CInt(GenRegistry.RegGetValue("ToolPac", ObjKey, "RowNum", RowNum.Value))
        ColNum.Value = CInt(GenRegistry.RegGetValue("ToolPac", ObjKey, "ColNum", ColNum.Value))
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        GenRegistry.RegPutValue("ToolPac", ObjKey, "RowNum", RowNum.Value)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ColNum", ColNum.Value)
        Opacity = 0
        TblCmdUtils.RowsToTable(Enumerable.Range(0, RowNum.Value).Select(Function(RowIdx) Enumerable.Repeat("", ColNum.Value).ToList).ToList, TblTit.Text.Trim)
        Close()
    End Sub

End Class
