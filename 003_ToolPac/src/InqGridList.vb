Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>The selected objects in a grid, one row each: handle, type, layer, colour, linetype, and for curves length and area.</summary>
Public Class InqGridList

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        For Each ColHdr As String In {"Handle", "Type", "Layer", "Color", "Linetype", "Length", "Area"}
            LstGrd.Columns.Add("Lst" & ColHdr, ColHdr)
        Next
    End Sub

    ''' <summary>
    ''' Hides the form during selection and shows it again afterwards. The grid is cleared only
    ''' after a selection succeeds, so cancelling keeps the old rows.
    ''' </summary>
    Private Sub ObjSel_Click(sender As Object, e As EventArgs) Handles ObjSel.Click
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New PromptSelectionOptions With {.MessageForAdding = vbLf & "DS> Select Objects to List: "})
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        LstGrd.Rows.Clear()
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each EntId As ObjectId In SelRes.Value.GetObjectIds
                ' TryCast leaves Crv as Nothing for non-curves, which then get blank Length and
                ' Area cells.
                Dim Ent As Entity = CType(ThisTrx.GetObject(EntId, OpenMode.ForRead), Entity), Crv As Curve = TryCast(Ent, Curve)
                ' Length is the distance at the end parameter, i.e. the whole length along the
                ' curve. Area is filled only for closed curves, so an open polyline shows a length
                ' but no area. Both use the drawing's decimal places through Fmt.
                LstGrd.Rows.Add(Ent.Handle.ToString, Ent.GetType.Name, Ent.Layer, Ent.Color.ColorName, Ent.Linetype,
                                If(Crv Is Nothing, "", InqCmdUtils.Fmt(Crv.GetDistanceAtParameter(Crv.EndParam))), If(Crv IsNot Nothing AndAlso Crv.Closed, InqCmdUtils.Fmt(Crv.Area), ""))
            Next
            ThisTrx.Commit()
        End Using
    End Sub

End Class
