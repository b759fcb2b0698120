Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Palette of key notes, a key and its note a row, kept in the settings as they are edited: Place Key writes the
''' chosen row's key as MText at a picked point, Legend writes every key with its note, a line each.
''' </summary>
Public Class AnnKeyNotes

    Public Sub New()
        InitializeComponent()
        For Each KeyRow As String In GenRegistry.RegGetValue("ToolPac", "AnnKeyNot", "KeyLst", "").Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
            KeyGrd.Rows.Add(KeyRow.Split(ChrW(166)))
        Next
    End Sub

    ''' <summary>The rows with a key: key and note.</summary>
    Private Function KeyRows() As List(Of String())
        Return KeyGrd.Rows.Cast(Of DataGridViewRow).Where(Function(WrkRow) Not WrkRow.IsNewRow AndAlso Convert.ToString(WrkRow.Cells(0).Value) <> "").
            Select(Function(WrkRow) {Convert.ToString(WrkRow.Cells(0).Value), Convert.ToString(WrkRow.Cells(1).Value)}).ToList
    End Function

    Private Sub KeyGrd_Changed(sender As Object, e As EventArgs) Handles KeyGrd.CellEndEdit, KeyGrd.UserDeletedRow
        GenRegistry.RegPutValue("ToolPac", "AnnKeyNot", "KeyLst", String.Join("|", KeyRows.Select(Function(KeyNot) KeyNot(0) & ChrW(166) & KeyNot(1))))
    End Sub

    ''' <summary>Writes the text as MText at a picked point.</summary>
    Private Sub PlaceText(ByVal MtxTxt As String)
        Dim PntRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> Mtext Location:"))
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Using DocLck = SupExtEditor.ActEdt.Document.LockDocument, ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim NewMtx As New MText
            NewMtx.SetDatabaseDefaults()
            NewMtx.Location = PntRes.Value
            NewMtx.Contents = MtxTxt
            SupExtEditor.ActSpc().AppendEntity(NewMtx)
            ThisTrx.AddNewlyCreatedDBObject(NewMtx, True)
            ThisTrx.Commit()
        End Using
    End Sub

    Private Sub KeyIns_Click(sender As Object, e As EventArgs) Handles KeyIns.Click
        Dim KeyTxt As String = If(KeyGrd.CurrentRow Is Nothing, "", Convert.ToString(KeyGrd.CurrentRow.Cells(0).Value))
        If KeyTxt = "" Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Key Note Chosen !!!") : Exit Sub
        PlaceText(KeyTxt)
    End Sub

    Private Sub KeyLeg_Click(sender As Object, e As EventArgs) Handles KeyLeg.Click
        If KeyRows.Count = 0 Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Key Notes !!!") : Exit Sub
        PlaceText(String.Join("\P", KeyRows.Select(Function(KeyNot) KeyNot(0) & " " & KeyNot(1))))
    End Sub

End Class
