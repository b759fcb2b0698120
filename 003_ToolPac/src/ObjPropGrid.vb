Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Shows every property of an object of the current space (chosen by handle and type) in a property grid, where it
''' can be edited; OK keeps the edits, Cancel drops them.
''' </summary>
Public Class ObjPropGrid
    Private ReadOnly PrpTr As Transaction = ActDbs.TransactionManager.StartTransaction
    Private ReadOnly PrpIds As New List(Of ObjectId)

    Public Sub New()
        InitializeComponent()
        Dim PrpSpc As BlockTableRecord = PrpTr.GetObject(ActDbs.CurrentSpaceId, OpenMode.ForRead)
        For Each PrpId As ObjectId In PrpSpc
            PrpIds.Add(PrpId)
            PrpObj.Items.Add(PrpId.Handle.Value.ToString("X") & "  " & PrpId.ObjectClass.DxfName)
        Next
        If PrpObj.Items.Count > 0 Then PrpObj.SelectedIndex = 0
    End Sub

    Private Sub PrpObj_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PrpObj.SelectedIndexChanged
        PrpGrd.SelectedObject = PrpTr.GetObject(PrpIds(PrpObj.SelectedIndex), OpenMode.ForWrite)
    End Sub

    Private Sub PrpOk_Click(sender As Object, e As EventArgs) Handles PrpOk.Click
        PrpTr.Commit()
        Close()
    End Sub

    Private Sub ObjPropGrid_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        PrpTr.Dispose()
    End Sub

End Class
