Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Layer properties: pick a layer (the current one to start), set its colour index (1-255) and whether it plots;
''' OK writes them to the layer.
''' </summary>
Public Class LayProperties

    ''' <summary>
    ''' Dark styling comes first, then the layer names are listed in layer-table order inside a
    ''' read-only transaction that is never committed.
    ''' </summary>
    Private Sub LayProperties_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt()) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each LayId As ObjectId In CType(SupExtDatabase.ActDbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)
                LayNam.Items.Add(CType(LayId.GetObject(OpenMode.ForRead), LayerTableRecord).Name)
            Next
        End Using
        ' Selecting the current layer's name changes the list index, which raises
        ' SelectedIndexChanged, so the colour and plot controls are filled from that layer at
        ' load.
        LayNam.SelectedItem = SupExtEditor.ActiveLayer
    End Sub

    ' The picked layer opened in the open transaction.
    Private Function LayRec(ByVal OpnMod As OpenMode) As LayerTableRecord
        ' The ObjectId.GetObject calls use the database's top transaction, so every caller must
        ' already have one open.
        Return CType(SupExtDatabase.ActDbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)(CStr(LayNam.SelectedItem)).GetObject(OpnMod)
    End Function

    Private Sub LayNam_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LayNam.SelectedIndexChanged
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim WrkLay As LayerTableRecord = LayRec(OpenMode.ForRead)
            ' The colour index is clamped to 1-255, so ByBlock (0) shows as 1 and ByLayer (256)
            ' shows as 255.
            LayCol.Value = Math.Max(1, Math.Min(255, CInt(WrkLay.Color.ColorIndex)))
            LayPlt.Checked = WrkLay.IsPlottable
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim WrkLay As LayerTableRecord = LayRec(OpenMode.ForWrite)
            ' The colour is written as a plain ACI index from the control, so a layer that had
            ' ByLayer or ByBlock gets a fixed index.
            WrkLay.Color = Color.FromColorIndex(ColorMethod.ByAci, CShort(LayCol.Value))
            WrkLay.IsPlottable = LayPlt.Checked
            ' Without the commit, the transaction's end would drop the colour and plot changes.
            Trn.Commit()
        End Using
        Close()
    End Sub

End Class
