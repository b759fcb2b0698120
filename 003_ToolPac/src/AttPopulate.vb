Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Fills one attribute of every insert of a block with a value (with Empty Only, only where it has none); the last
''' block, tag and value are kept in the settings.
''' </summary>
Public Class AttPopulate
    ''' <summary>
    ''' Settings key under ToolPac for the four values restored on Load and stored on closing.
    ''' </summary>
    Private ObjKey As String = "BlkAttPop"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' AttBlocks opens block records through the open transaction, so the list is filled
            ' inside one.
            BlkLst.Items.AddRange(AttBlocks.ToArray)
        End Using
        ' Setting a stored name that is not listed leaves no selection, and the first block is
        ' then chosen. Either way SelectedIndexChanged refills the tags before the saved tag is
        ' looked up.
        BlkLst.SelectedItem = GenRegistry.RegGetValue("ToolPac", ObjKey, "BlkNam", "")
        If BlkLst.SelectedIndex < 0 AndAlso BlkLst.Items.Count > 0 Then BlkLst.SelectedIndex = 0
        Dim TagNam As String = GenRegistry.RegGetValue("ToolPac", ObjKey, "TagNam", "")
        ' A stored tag that the chosen block lacks is ignored, and the first tag picked by the
        ' refresh stays selected.
        If TagLst.Items.Contains(TagNam) Then TagLst.SelectedItem = TagNam
        AttVal.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "AttVal", "")
        EmpOnl.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "EmpOnl", False)
    End Sub

    ''' <summary>
    ''' The settings are written on every close, whatever the dialog result.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "BlkNam", BlkLst.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "TagNam", TagLst.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "AttVal", AttVal.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "EmpOnl", EmpOnl.Checked)
    End Sub

    Private Sub BlkLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BlkLst.SelectedIndexChanged
        TagLst.Items.Clear()
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            TagLst.Items.AddRange(SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlkLst.Text, OpenMode.ForRead).TagList.ToArray)
        End Using
        ' Preselecting the first tag means Accept has a tag whenever the block defines one.
        If TagLst.Items.Count > 0 Then TagLst.SelectedIndex = 0
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Without a tag nothing is written. The message shows and the form stays open.
        If TagLst.SelectedIndex < 0 Then ResMsg.Text = "No Attribute Selected" : Exit Sub
        Dim PopQty As Integer = 0
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Every direct insert of the block in the drawing is visited, not only those in the
            ' current space.
            For Each InsOid As ObjectId In SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlkLst.Text, OpenMode.ForRead).GetBlockReferenceIds(True, False)
                ' AttByTag matches the tag ignoring case and opens the match for write, so it can
                ' be set directly.
                Dim AttRef As AttributeReference = AttByTag(WrkTrn.GetObject(InsOid, OpenMode.ForRead), TagLst.Text)
                ' With Empty Only, any text skips the attribute, spaces included. Example: a value
                ' of " " is kept.
                If AttRef Is Nothing OrElse (EmpOnl.Checked AndAlso AttRef.TextString <> "") Then Continue For
                AttRef.TextString = AttVal.Text : PopQty += 1
            Next
            WrkTrn.Commit()
        End Using
        ' The count goes to the form, which stays open so that further values can be applied.
        ResMsg.Text = PopQty & " Attribute(s) Populated"
    End Sub

End Class
