Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The attributes of the inserts in the current space as a grid: one row per insert (block name and handle first),
''' one column per tag (cells of tags an insert lacks are locked); OK writes the values changed back.
''' </summary>
Public Class AttGridEdit

    ''' <summary>
    ''' Load fills the grid in one read transaction. Each insert that has attributes adds a row
    ''' whose first two cells are its block name and handle. Each tag not met before adds a column,
    ''' so columns follow the order in which tags first appear.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In CType(WrkTrn.GetObject(SupExtDatabase.ActDbs.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                Dim BlkRef As BlockReference = TryCast(WrkTrn.GetObject(EntOid, OpenMode.ForRead), BlockReference)
                If BlkRef Is Nothing OrElse BlkRef.AttributeCollection.Count = 0 Then Continue For
                Dim GrdRow As DataGridViewRow = AttGrd.Rows(AttGrd.Rows.Add(BlkRef.Name, BlkRef.Handle.ToString))
                ' The row keeps the insert's ObjectId so that Accept can reopen the same insert,
                ' whatever the row order.
                GrdRow.Tag = EntOid
                For Each AttOid As ObjectId In BlkRef.AttributeCollection
                    Dim AttRef As AttributeReference = WrkTrn.GetObject(AttOid, OpenMode.ForRead)
                    If Not AttGrd.Columns.Contains(AttRef.Tag) Then AttGrd.Columns.Add(AttRef.Tag, AttRef.Tag)
                    ' Cells are found by tag name. If one insert holds the same tag twice, the
                    ' later value overwrites the earlier one in the shared cell.
                    GrdRow.Cells(AttRef.Tag).Value = AttRef.TextString
                Next
            Next
        End Using
        ' After every row exists, a cell that was never assigned still holds Nothing. Example:
        ' insert A has tags X and Y, insert B only Y; B's X cell stays Nothing and is locked.
        For Each GrdRow As DataGridViewRow In AttGrd.Rows
            For Each GrdCel As DataGridViewCell In GrdRow.Cells
                If GrdCel.Value Is Nothing Then GrdCel.ReadOnly = True
            Next
        Next
    End Sub

    ''' <summary>
    ''' For each row, Accept reopens its insert and compares every attribute with the cell of its
    ''' tag. Only attributes whose value differs are counted in ChgQty.
    ''' </summary>
    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim ChgQty As Integer = 0
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each GrdRow As DataGridViewRow In AttGrd.Rows
                For Each AttOid As ObjectId In CType(WrkTrn.GetObject(CType(GrdRow.Tag, ObjectId), OpenMode.ForRead), BlockReference).AttributeCollection
                    Dim AttRef As AttributeReference = WrkTrn.GetObject(AttOid, OpenMode.ForRead)
                    ' A cell that was never filled, or that the user cleared, can hold Nothing.
                    ' The If turns it into empty text, so it compares and writes as "".
                    Dim NewVal As String = If(CStr(GrdRow.Cells(AttRef.Tag).Value), "")
                    ' UpgradeOpen is called only when the value differs, so unchanged attributes
                    ' stay open for read. Two attributes sharing a tag both receive that one
                    ' cell's value.
                    If NewVal <> AttRef.TextString Then AttRef.UpgradeOpen() : AttRef.TextString = NewVal : ChgQty += 1
                Next
            Next
            ' Without Commit, leaving the Using discards every change made in the loop.
            WrkTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & ChgQty & " Attribute(s) Changed")
        DialogResult = DialogResult.OK
    End Sub

End Class
