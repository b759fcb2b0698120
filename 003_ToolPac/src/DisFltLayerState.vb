Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Floating layer state palette: the list holds the layer states saved in the active drawing, read again each time
''' it opens; the one chosen is restored (every property of every layer it holds).
''' </summary>
Public Class DisFltLayerState

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub StaLst_DropDown(sender As Object, e As EventArgs) Handles StaLst.DropDown
        StaLst.Items.Clear()
        StaLst.Items.AddRange(SupExtDatabase.ActDbs.LayerStateManager.GetLayerStateNames(False, False).OrderBy(Function(StaNam) StaNam).ToArray)
    End Sub

    Private Sub StaLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StaLst.SelectedIndexChanged
        If StaLst.SelectedItem Is Nothing Then Exit Sub
        Using DocLck = SupExtEditor.ActEdt.Document.LockDocument
            SupExtDatabase.ActDbs.LayerStateManager.RestoreLayerState(CStr(StaLst.SelectedItem), ObjectId.Null, 0, CType(1023, LayerStateMasks))
        End Using
        SupExtEditor.ActEdt.Regen()
    End Sub

End Class
