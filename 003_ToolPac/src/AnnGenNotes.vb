Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Writes general notes as one MText at a picked point: the title, then each line of the notes numbered in turn (blank
''' lines skipped). The title, notes and height are kept for the next run.
''' </summary>
Public Class AnnGenNotes
    Private ObjKey As String = "AnnGenNot"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        TitTxt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "TitTxt", "GENERAL NOTES")
        ' The notes are kept as one value joined with "|" and split back into lines here. A "|"
        ' typed inside a note therefore comes back as a line break.
        NotTxt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "NotTxt", "").Replace("|", vbCrLf)
        TxtHgt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "TxtHgt", "2.5")
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Lines are trimmed and blank ones dropped before numbering, so the numbers run without
        ' gaps.
        Dim NotLst As List(Of String) = NotTxt.Lines.Select(Function(NotLin) NotLin.Trim).Where(Function(NotLin) NotLin <> "").ToList
        Dim HgtVal As Double = GenStrings.ToDouble(TxtHgt.Text)
        ' Nothing is stored or drawn when there are no notes or the height is zero or less.
        If NotLst.Count = 0 OrElse HgtVal <= 0 Then MsgBox("Enter Notes and a Text Height!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "TitTxt", TitTxt.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "NotTxt", String.Join("|", NotLst))
        GenRegistry.RegPutValue("ToolPac", ObjKey, "TxtHgt", TxtHgt.Text)
        ' The form is made invisible rather than closed while the point is picked.
        Opacity = 0
        Dim PtrIns As PromptPointResult = SupExtEditor.ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> Notes Insertion Point:"))
        If PtrIns.Status = PromptStatus.OK Then
            Dim MtxTxt As New List(Of String)
            If TitTxt.Text.Trim <> "" Then MtxTxt.Add(TitTxt.Text.Trim)
            ' Notes "Wall" and "Roof" become "1. Wall" and "2. Roof". The trimmed title, when not
            ' blank, is the first line and has no number.
            MtxTxt.AddRange(NotLst.Select(Function(NotLin, NotIdx) (NotIdx + 1) & ". " & NotLin))
            Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                ' \P is the MText paragraph break, so the title and each note get a line of their
                ' own.
                Dim NotMtx As New MText With {.Location = PtrIns.Value, .TextHeight = HgtVal, .Contents = String.Join("\P", MtxTxt)}
                NotMtx.SetDatabaseDefaults(SupExtDatabase.ActDbs)
                SupExtEditor.ActSpc.AppendEntity(NotMtx)
                ThisTrx.AddNewlyCreatedDBObject(NotMtx, True)
                ThisTrx.Commit()
            End Using
        End If
        ' The form closes whether or not a point was picked.
        Close()
    End Sub

End Class
