Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Draws a legend of the checked blocks from a picked point down: one insert a row, its name beside it (with the
''' number of its inserts in the drawing if asked), rows the spacing apart.
''' </summary>
Public Class BlkLegend
    ''' <summary>
    ''' The key names the registry section holding the spacing, text height and count option.
    ''' </summary>
    Private ObjKey As String = "BlkLegGen"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each BlkStr As String In SupExtDatabase.BlockList(SupExtDatabase.ActDbs, False, False)
                ' Every block is added already checked, so the default legend shows all of them.
                BlkLst.Items.Add(BlkStr, True)
            Next
        End Using
        RowSpc.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "RowSpc", "10")
        TxtHgt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "TxtHgt", "2.5")
        BlkCnt.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "BlkCnt", False)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Both values are parsed before the check, so a zero or negative result in either one
        ' stops the dialog.
        Dim SpcVal As Double = GenStrings.ToDouble(RowSpc.Text), HgtVal As Double = GenStrings.ToDouble(TxtHgt.Text)
        If BlkLst.CheckedItems.Count = 0 OrElse SpcVal <= 0 OrElse HgtVal <= 0 Then MsgBox("Check Blocks, Spacing and Height!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "RowSpc", RowSpc.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "TxtHgt", TxtHgt.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "BlkCnt", BlkCnt.Checked)
        Opacity = 0
        ' Cancelling the point prompt skips the drawing step, but the form still closes below.
        Dim PtrIns As PromptPointResult = SupExtEditor.ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> Legend Insertion Point:"))
        If PtrIns.Status = PromptStatus.OK Then
            Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                ' The current space is fetched once and reused for every insert and text of the
                ' legend.
                Dim CurSpc As BlockTableRecord = SupExtEditor.ActSpc
                Dim RowIdx As Integer = 0
                For Each BlkStr As String In BlkLst.CheckedItems
                    ' Each checked name is looked up in turn, in the order the list shows them.
                    Dim BlkRec As BlockTableRecord = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlkStr, OpenMode.ForRead)
                    ' The count is taken before the legend adds its own insert.
                    Dim TxtStr As String = BlkStr & If(BlkCnt.Checked, " (" & BlkRec.GetBlockReferenceIds(True, False).Count & ")", "")
                    ' Rows go downward from the picked point. With a pick at (100,50,0) and
                    ' spacing 10, the third row (RowIdx 2) sits at Y 30.
                    Dim RowPnt As New Point3d(PtrIns.Value.X, PtrIns.Value.Y - RowIdx * SpcVal, PtrIns.Value.Z)
                    ' The legend inserts use scale 1 and rotation 0, whatever scale the blocks
                    ' have elsewhere.
                    SupExtBlockRec.AddInsert(CurSpc, BlkRec, RowPnt, 1, 0, Nothing)
                    ' The text sits one spacing to the right of the insert point on the same row,
                    ' so the spacing sets both the row gap and the text offset. In the example
                    ' above, the text is at X 110.
                    Dim LegTxt As New DBText With {.Position = New Point3d(RowPnt.X + SpcVal, RowPnt.Y, RowPnt.Z), .Height = HgtVal, .TextString = TxtStr}
                    CurSpc.AppendEntity(LegTxt)
                    ' The new text must be registered with the transaction as well as appended to
                    ' the space, or it would not be kept on Commit.
                    ThisTrx.AddNewlyCreatedDBObject(LegTxt, True)
                    RowIdx += 1
                Next
                ThisTrx.Commit()
            End Using
        End If
        ' The form closes whether the legend was drawn or the point was cancelled.
        Close()
    End Sub

End Class
