Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' The attributes of selected block inserts as a table: a header row of the tags (in the order first met), then a
''' row of values for each insert, the block name first when asked.
''' </summary>
Public Class TblConvBlock
    ''' <summary>
    ''' Registry value name that keeps this dialog's checkbox apart from the settings of the other
    ''' table dialogs, which use their own keys.
    ''' </summary>
    Private ObjKey As String = "TblCnvAtt"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' Restores the block-name column option; the designer's state is passed as the fallback.
        BlkCol.Checked = CBool(GenRegistry.RegGetValue("ToolPac", ObjKey, "BlkCol", BlkCol.Checked))
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Saved before selecting, so it persists even if the selection is cancelled.
        GenRegistry.RegPutValue("ToolPac", ObjKey, "BlkCol", BlkCol.Checked)
        Opacity = 0
        ' Only block references pass this filter, which lets the cast to BlockReference below
        ' hold.
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter({New TypedValue(CInt(DxfCode.Start), "INSERT")}))
        If SelRes.Status = PromptStatus.OK Then
            Dim TxtRow As New List(Of List(Of String))
            Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                ' Inserts without attributes are dropped and add no row.
                Dim BlkLst = SelRes.Value.GetObjectIds.Select(Function(EntOid) CType(Trx.GetObject(EntOid, OpenMode.ForRead), BlockReference)).Select(Function(BlkRef) _
                    (Nam:=BlkRef.Name, Att:=BlkCmdUtils.AttributeDic(BlkRef, OpenMode.ForRead))).Where(Function(BlkItm) BlkItm.Att.Count > 0).ToList
                ' Tags differing only in case share one column under the first spelling met.
                Dim TagLst As List(Of String) = BlkLst.SelectMany(Function(BlkItm) BlkItm.Att.Keys).Distinct(StringComparer.OrdinalIgnoreCase).ToList
                If TagLst.Count > 0 Then TxtRow.Add(If(BlkCol.Checked, {"BLOCK"}, {}).Concat(TagLst).ToList)
                For Each BlkItm In BlkLst
                    ' A missing tag gives an empty cell: with tags A, B, C and an insert holding
                    ' only B, the row is "", B's text, "".
                    TxtRow.Add(If(BlkCol.Checked, {BlkItm.Nam}, {}).Concat(TagLst.Select(Function(TagNam) If(BlkItm.Att.ContainsKey(TagNam), BlkItm.Att(TagNam).TextString, ""))).ToList)
                Next
            End Using
            ' Built after the read-only transaction, which ends without Commit.
            TblCmdUtils.RowsToTable(TxtRow, TblTit.Text.Trim)
        End If
        Close()
    End Sub

End Class
