Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The object types of the current space with their counts: Select leaves the objects of the chosen types selected
''' (for the next command), Erase erases them.
''' </summary>
Public Class ObjManager

    Private ReadOnly TypIds As New Dictionary(Of String, List(Of ObjectId))

    Private Sub ObjManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TypIds.Clear()
        ObjGrd.Rows.Clear()
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each EntId As ObjectId In CType(Trx.GetObject(ActDbs.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                If EntId.IsErased Then Continue For
                Dim TypNam As String = EntId.ObjectClass.DxfName
                If Not TypIds.ContainsKey(TypNam) Then TypIds.Add(TypNam, New List(Of ObjectId))
                TypIds(TypNam).Add(EntId)
            Next
            Trx.Commit()
        End Using
        For Each TypNam As String In TypIds.Keys.OrderBy(Function(k) k)
            ObjGrd.Rows.Add(TypNam, TypIds(TypNam).Count)
        Next
    End Sub

    ' The objects of the chosen rows' types.
    Private Function Chosen() As ObjectId()
        Return ObjGrd.SelectedRows.Cast(Of DataGridViewRow).SelectMany(Function(r) TypIds(CStr(r.Cells(0).Value))).ToArray
    End Function

    Private Sub ObjSel_Click(sender As Object, e As EventArgs) Handles ObjSel.Click
        ActEdt.SetImpliedSelection(Chosen)
        DialogResult = DialogResult.OK
    End Sub

    Private Sub ObjDel_Click(sender As Object, e As EventArgs) Handles ObjDel.Click
        ObjectErase(ActDbs, Chosen)
        ObjManager_Load(sender, e)
    End Sub

End Class
