Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Lists the drawing's blocks with the number of their inserts and of their attributes; Zoom (or a double click)
''' shows the inserts of the selected block.
''' </summary>
Public Class BlkReview

    Public Sub New()
        InitializeComponent()
        ' The records are only read, so the transaction is disposed without Commit.
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each BlkNam As String In BlockList(ActDbs, False, False)
                Dim BlkRec As BlockTableRecord = BlockRecByName(ActDbs, BlkNam, OpenMode.ForRead)
                ' The columns hold the name, the number of direct inserts and the number of
                ' attribute tags.
                RevLst.Items.Add(New ListViewItem({BlkNam, BlkRec.GetBlockReferenceIds(True, False).Count.ToString, BlkRec.TagList.Count.ToString}))
            Next
        End Using
    End Sub

    Private Sub RevZom_Click(sender As Object, e As EventArgs) Handles RevZom.Click, RevLst.DoubleClick
        If RevLst.SelectedItems.Count = 0 Then Exit Sub
        ' InsExt is only valid once the first extents have been assigned to it. InsCnt tells the
        ' loop whether to assign or to merge.
        Dim InsExt As New Extents3d, InsCnt As Integer
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each InsOid As ObjectId In BlockRecByName(ActDbs, RevLst.SelectedItems(0).Text, OpenMode.ForRead).GetBlockReferenceIds(True, False)
                Dim EntExt As Extents3d = CType(Trx.GetObject(InsOid, OpenMode.ForRead), Entity).GeometricExtents
                ' The first insert's extents start the box, and each later one widens it to cover
                ' both.
                If InsCnt = 0 Then InsExt = EntExt Else InsExt.AddExtents(EntExt)
                InsCnt += 1
            Next
        End Using
        ' A block with no inserts leaves InsCnt at 0, so no zoom is attempted.
        If InsCnt > 0 Then ZoomWindow(ActEdt, InsExt.MinPoint, InsExt.MaxPoint, 1.1)
    End Sub

End Class
