Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Selects the inserts of the current space of one block whose attribute of the tag chosen matches the value
''' given (wildcards * and ?, any case); they become the drawing's selection.
''' </summary>
Public Class BlkSelectAtt
    ''' <summary>
    ''' The key names the registry section that keeps the last value pattern.
    ''' </summary>
    Private ObjKey As String = "BlkSelAtt"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' Only blocks with attribute definitions are offered, since there is nothing to match on
        ' the others.
        For Each BlkNamStr As String In SupExtDatabase.BlockList(SupExtDatabase.ActDbs, False, False)
            If SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlkNamStr, OpenMode.ForRead).HasAttributeDefinitions Then BlkNam.Items.Add(BlkNamStr)
        Next
        ' The default pattern "*" matches every value, so the selection covers all inserts of the
        ' block.
        TagVal.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "TagVal", "*")
        ' Selecting the first block raises SelectedIndexChanged, which fills the tag list for it.
        If BlkNam.Items.Count > 0 Then BlkNam.SelectedIndex = 0
    End Sub

    Private Sub BlkNam_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BlkNam.SelectedIndexChanged
        TagNam.Items.Clear()
        TagNam.Items.AddRange(SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlkNam.Text, OpenMode.ForRead).TagList.ToArray)
        If TagNam.Items.Count > 0 Then TagNam.SelectedIndex = 0
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' An empty tag list, meaning no block with attributes was listed, leaves nothing to match,
        ' and the dialog stays open.
        If TagNam.SelectedIndex < 0 Then MsgBox("No Block with Attributes!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "TagVal", TagVal.Text)
        Dim SelIds As New List(Of ObjectId)
        Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Only entities owned by the current space are scanned, so inserts in other layouts or
            ' inside blocks are not found.
            For Each EntOid As ObjectId In CType(Trx.GetObject(SupExtDatabase.ActDbs.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                Dim BlkRef As BlockReference = TryCast(Trx.GetObject(EntOid, OpenMode.ForRead), BlockReference)
                ' Anything that is not an insert, and inserts whose Name differs from the chosen
                ' block, are skipped.
                If BlkRef Is Nothing OrElse BlkRef.Name <> BlkNam.Text Then Continue For
                For Each AttOid As ObjectId In BlkRef.AttributeCollection
                    Dim AttRef As AttributeReference = CType(Trx.GetObject(AttOid, OpenMode.ForRead), AttributeReference)
                    ' Both sides are upper-cased before VB's Like, so matching ignores case: "a1*"
                    ' matches "A12". Exit For keeps an insert from being added once per matching
                    ' attribute.
                    If AttRef.Tag = TagNam.Text AndAlso AttRef.TextString.ToUpper Like TagVal.Text.ToUpper Then SelIds.Add(EntOid) : Exit For
                Next
            Next
        End Using
        ' The matches become the drawing's implied selection, ready for the next command. An empty
        ' list leaves nothing selected.
        SupExtEditor.ActEdt.SetImpliedSelection(SelIds.ToArray)
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & SelIds.Count & " insert(s) selected.")
        DialogResult = DialogResult.OK
    End Sub

End Class
