Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Lists the erased objects of the current space (handle, type, layer); Restore brings the checked ones back.
''' </summary>
Public Class ObjUnErase
    ''' <summary>
    ''' UneIds is filled in step with UneLst's items, so a list index is also the index of its
    ''' object id.
    ''' </summary>
    Private ReadOnly UneIds As New List(Of ObjectId)

    Public Sub New()
        InitializeComponent()
        Using UneTr As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim UneSpc As BlockTableRecord = UneTr.GetObject(ActDbs.CurrentSpaceId, OpenMode.ForRead)
            ' IncludingErased lists erased entries too, which plain enumeration of the block would
            ' skip.
            For Each UneId As ObjectId In UneSpc.IncludingErased
                If Not UneId.IsErased Then Continue For
                ' The third argument allows an erased object to be opened; without it, opening an
                ' erased object fails.
                Dim UneEnt As Entity = UneTr.GetObject(UneId, OpenMode.ForRead, True)
                UneIds.Add(UneId)
                UneLst.Items.Add(UneId.Handle.Value.ToString("X") & "  " & UneId.ObjectClass.DxfName & "  " & UneEnt.Layer)
            Next
        End Using
    End Sub

    Private Sub UneAll_Click(sender As Object, e As EventArgs) Handles UneAll.Click
        For UneIdx As Integer = 0 To UneLst.Items.Count - 1
            UneLst.SetItemChecked(UneIdx, True)
        Next
    End Sub

    Private Sub UneOk_Click(sender As Object, e As EventArgs) Handles UneOk.Click
        Using UneTr As Transaction = ActDbs.TransactionManager.StartTransaction
            ' CheckedIndices gives list positions, which map straight to UneIds by index.
            For Each UneIdx As Integer In UneLst.CheckedIndices
                ' Erase(False) reverses the erasure and brings the object back into the drawing.
                UneTr.GetObject(UneIds(UneIdx), OpenMode.ForWrite, True).Erase(False)
            Next
            UneTr.Commit()
        End Using
        Close()
    End Sub

End Class
