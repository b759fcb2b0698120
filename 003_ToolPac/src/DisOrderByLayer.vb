Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Draw order by layer: the layers of the drawing are put in order with Up and Down; OK draws the objects of the
''' current space layer by layer, the layer at the top of the list on top, keeping their order within each layer.
''' </summary>
Public Class DisOrderByLayer

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            OrdLst.Items.AddRange(SupExtDatabase.LayerList(SupExtDatabase.ActDbs, True).ToArray)
            Trn.Commit()
        End Using
    End Sub

    Private Sub OrdMov_Click(sender As Object, e As EventArgs) Handles OrdUpp.Click, OrdDwn.Click
        Dim OldIdx As Integer = OrdLst.SelectedIndex, NewIdx As Integer = OldIdx + If(sender Is OrdUpp, -1, 1)
        If OldIdx < 0 OrElse NewIdx < 0 OrElse NewIdx >= OrdLst.Items.Count Then Exit Sub
        Dim LayNam As Object = OrdLst.SelectedItem
        OrdLst.Items.RemoveAt(OldIdx)
        OrdLst.Items.Insert(NewIdx, LayNam)
        OrdLst.SelectedIndex = NewIdx
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim LayOrd As List(Of String) = OrdLst.Items.Cast(Of String).ToList
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim SpcRec As BlockTableRecord = Trn.GetObject(SupExtDatabase.ActDbs.CurrentSpaceId, OpenMode.ForRead)
            Dim DotTbl As DrawOrderTable = Trn.GetObject(SpcRec.DrawOrderTableId, OpenMode.ForWrite)
            ' OrderBy keeps the order within a layer; the layers low in the list go first, so they are drawn first.
            Dim NewOrd As ObjectId() = DotTbl.GetFullDrawOrder(0).Cast(Of ObjectId).
                OrderByDescending(Function(EntOid) LayOrd.FindIndex(Function(LayNam) LayNam.Equals(CType(Trn.GetObject(EntOid, OpenMode.ForRead), Entity).Layer, StringComparison.OrdinalIgnoreCase))).ToArray
            DotTbl.MoveToTop(New ObjectIdCollection(NewOrd))
            Trn.Commit()
        End Using
        SupExtEditor.ActEdt.Regen()
        DialogResult = DialogResult.OK
    End Sub

End Class
