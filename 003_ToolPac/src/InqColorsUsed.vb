Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The colours the drawing uses, each with a swatch, the number of objects (in every space and block) and of
''' layers that have it; Select picks the objects of the current space in the chosen colour.
''' </summary>
Public Class InqColorsUsed

    ''' <summary>
    ''' Fills the grid once, on load. Colours are counted over every entity in every block table
    ''' record (model space, layouts and block definitions alike) and over every layer, then one row
    ''' is added per colour name.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        For Each ColHdr As String In {"Swatch", "Color", "Objects", "Layers"}
            ColGrd.Columns.Add("Col" & ColHdr, ColHdr)
        Next
        ' Keyed by colour name, so rows come out in name order. Each value holds the swatch
        ' colour, the name, the object count and the layer count, in the slot order Tally uses.
        Dim ColUse As New SortedDictionary(Of String, Object())
        ' Adds one to slot 2 (objects) or slot 3 (layers) of the colour's entry. The entry is
        ' created with zero counts the first time its name is seen, so colours sharing a name
        ' share a row.
        Dim Tally = Sub(WrkCol As Autodesk.AutoCAD.Colors.Color, ColIdx As Integer)
                        If Not ColUse.ContainsKey(WrkCol.ColorName) Then ColUse(WrkCol.ColorName) = {WrkCol.ColorValue, WrkCol.ColorName, 0, 0}
                        ColUse(WrkCol.ColorName)(ColIdx) += 1
                    End Sub
        Dim Dbs As Database = SupExtDatabase.ActDbs
        Using ThisTrx As Transaction = Dbs.TransactionManager.StartTransaction
            For Each BtrId As ObjectId In CType(ThisTrx.GetObject(Dbs.BlockTableId, OpenMode.ForRead), BlockTable)
                For Each EntId As ObjectId In CType(ThisTrx.GetObject(BtrId, OpenMode.ForRead), BlockTableRecord)
                    Tally(CType(ThisTrx.GetObject(EntId, OpenMode.ForRead), Entity).Color, 2)
                Next
            Next
            For Each LayId As ObjectId In CType(ThisTrx.GetObject(Dbs.LayerTableId, OpenMode.ForRead), LayerTable)
                Tally(CType(ThisTrx.GetObject(LayId, OpenMode.ForRead), LayerTableRecord).Color, 3)
            Next
            ThisTrx.Commit()
        End Using
        For Each ColRow As Object() In ColUse.Values
            ' The swatch cell gets no text; its background shows the colour.
            Dim RowIdx As Integer = ColGrd.Rows.Add("", ColRow(1), ColRow(2), ColRow(3))
            ColGrd.Rows(RowIdx).Cells(0).Style.BackColor = CType(ColRow(0), System.Drawing.Color)
        Next
    End Sub

    ''' <summary>
    ''' Matches the current row's colour name exactly, and only in the current space. The ids become
    ''' the editor's implied selection and the form then closes, even when nothing matched and 0 is
    ''' reported.
    ''' </summary>
    Private Sub ColSel_Click(sender As Object, e As EventArgs) Handles ColSel.Click
        If ColGrd.CurrentRow Is Nothing Then Exit Sub
        Dim ColNam As String = CStr(ColGrd.CurrentRow.Cells(1).Value)
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim SelIds As ObjectId() = CType(ThisTrx.GetObject(SupExtDatabase.ActDbs.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).
                Where(Function(EntId) CType(ThisTrx.GetObject(EntId, OpenMode.ForRead), Entity).Color.ColorName = ColNam).ToArray
            ThisTrx.Commit()
            SupExtEditor.ActEdt.SetImpliedSelection(SelIds)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & SelIds.Length & " Objects Selected in " & ColNam)
        End Using
        Close()
    End Sub

End Class
