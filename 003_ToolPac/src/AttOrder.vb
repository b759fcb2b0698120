Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The attribute definitions of a block put in another order (Up and Down move the selected tag); OK rebuilds the
''' definitions in that order and the attributes of every insert of the block after them, values kept.
''' </summary>
Public Class AttOrder

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' AttBlocks opens block records through the open transaction, hence the Using.
            ' Selecting the first block below raises SelectedIndexChanged, which fills the tags.
            BlkLst.Items.AddRange(AttBlocks.ToArray)
        End Using
        If BlkLst.Items.Count > 0 Then BlkLst.SelectedIndex = 0
    End Sub

    Private Sub BlkLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BlkLst.SelectedIndexChanged
        TagLst.Items.Clear()
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' The definitions' tags in their current order. Up and Down rearrange this list, and
            ' Accept applies its order.
            TagLst.Items.AddRange(SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlkLst.Text, OpenMode.ForRead).TagList.ToArray)
        End Using
    End Sub

    Private Sub TagMov_Click(sender As Object, e As EventArgs) Handles TagUp.Click, TagDwn.Click
        ' Both buttons share this handler, and the sender sets the step: -1 for Up, +1 for Down.
        ' Example: with three tags and the second selected, Up moves it to index 0; another Up
        ' gives -1 and exits.
        Dim OldIdx As Integer = TagLst.SelectedIndex, NewIdx As Integer = OldIdx + If(sender Is TagUp, -1, 1)
        If OldIdx < 0 OrElse NewIdx < 0 OrElse NewIdx >= TagLst.Items.Count Then Exit Sub
        Dim TagStr As Object = TagLst.Items(OldIdx)
        ' Removing and reinserting the item, then selecting it again, lets repeated clicks keep
        ' moving the same tag.
        TagLst.Items.RemoveAt(OldIdx) : TagLst.Items.Insert(NewIdx, TagStr)
        TagLst.SelectedIndex = NewIdx
    End Sub

    ''' <summary>Copies of the objects in the new tag order go to the end of their owner and the old ones are erased.</summary>
    Private Function Reordered(Of T As DBText)(ByVal EntLst As List(Of T), ByVal TagOf As Func(Of T, String)) As IEnumerable(Of T)
        ' Each object sorts by the index of its tag in the list. A tag missing from the list gets
        ' -1 and sorts first. OrderBy is stable, so objects with equal tags keep their order.
        Dim TagOrd As List(Of String) = TagLst.Items.Cast(Of String).ToList
        Return EntLst.OrderBy(Function(WrkEnt) TagOrd.IndexOf(TagOf(WrkEnt))).Select(Function(WrkEnt)
                                                                                       Dim NewEnt As T = CType(WrkEnt.Clone, T)
                                                                                       ' The source was opened for read, so it is upgraded
                                                                                       ' before being erased. Its clone was made first, and
                                                                                       ' is a new object that the caller must append and
                                                                                       ' add to the transaction.
                                                                                       WrkEnt.UpgradeOpen() : WrkEnt.Erase()
                                                                                       Return NewEnt
                                                                                   End Function).ToList
    End Function

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' With no tags there is nothing to rebuild, and the dialog stays open.
        If TagLst.Items.Count = 0 Then Exit Sub
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim BlkRec As BlockTableRecord = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlkLst.Text, OpenMode.ForWrite)
            ' Only attribute definitions are taken, and other entities stay where they are. The
            ' clones are appended after those entities, so the definitions end up last, in the new
            ' order.
            Dim DefLst As List(Of AttributeDefinition) = BlkRec.Cast(Of ObjectId).Select(Function(EntOid) WrkTrn.GetObject(EntOid, OpenMode.ForRead)).OfType(Of AttributeDefinition).ToList
            For Each AttDef As AttributeDefinition In Reordered(DefLst, Function(WrkDef) WrkDef.Tag)
                BlkRec.AppendEntity(AttDef) : WrkTrn.AddNewlyCreatedDBObject(AttDef, True)
            Next
            ' Each direct insert of the block gets its attributes cloned and re-appended in the
            ' same tag order. The clones carry the values the old attributes held.
            For Each InsOid As ObjectId In BlkRec.GetBlockReferenceIds(True, False)
                Dim BlkRef As BlockReference = WrkTrn.GetObject(InsOid, OpenMode.ForWrite)
                Dim AttLst As List(Of AttributeReference) = BlkRef.AttributeCollection.Cast(Of ObjectId).Select(Function(AttOid) CType(WrkTrn.GetObject(AttOid, OpenMode.ForRead), AttributeReference)).ToList
                For Each AttRef As AttributeReference In Reordered(AttLst, Function(WrkAtt) WrkAtt.Tag)
                    BlkRef.AttributeCollection.AppendAttribute(AttRef) : WrkTrn.AddNewlyCreatedDBObject(AttRef, True)
                Next
            Next
            ' Definitions and every insert's attributes are committed together, or not at all if
            ' an exception leaves the Using first.
            WrkTrn.Commit()
        End Using
        DialogResult = DialogResult.OK
    End Sub

End Class
