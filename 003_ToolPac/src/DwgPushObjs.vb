Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Pushes objects selected in the current drawing into each listed drawing: copies of them (with the layers and
''' blocks they use) go to its model space, and the drawing is saved.
''' </summary>
Public Class DwgPushObjs
    Private SelIds As ObjectId() = {}

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub ObjSel_Click(sender As Object, e As EventArgs) Handles ObjSel.Click
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection()
        If SelRes.Status = PromptStatus.OK Then SelIds = SelRes.Value.GetObjectIds
        ObjMsg.Text = SelIds.Length & " Object(s) Selected"
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If SelIds.Length = 0 Then MsgBox("No Objects Selected!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        If DwgLst.PrcLst.Rows.Count = 0 Then MsgBox("Nothing to Do!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        For Each WrkRow As DataGridViewRow In DwgLst.PrcLst.Rows
            Dim DwgFil As String = CStr(WrkRow.Cells(0).Value)
            Dim MsgTxt As String = DwgSideDb.DwgSkip(DwgFil, True)
            If MsgTxt = "" Then
                Using DwgDat As Database = DwgSideDb.ReadDwg(DwgFil)
                    MsgTxt = "Processed, " & DwgSideDb.CopyEnts(New ObjectIdCollection(SelIds), DwgDat) & " Object(s) Pushed"
                    DwgDat.SaveAs(DwgFil, DwgVersion.Current)
                End Using
            End If
            WrkRow.Cells(3).Value = MsgTxt
        Next
    End Sub

End Class
