Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Sets the background mask of the selected MText and multileader text: on or off, in the drawing's background colour
''' or not, and the border offset as a factor of the text height (1 to 5).
''' </summary>
Public Class AnnBackMask
    Private ObjKey As String = "AnnBakMsk"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        MskOn.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "MskOn", True)
        UseBkg.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "UseBkg", True)
        ScaFac.Value = CDec(GenRegistry.RegGetValue("ToolPac", ObjKey, "ScaFac", 1.5))
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        GenRegistry.RegPutValue("ToolPac", ObjKey, "MskOn", MskOn.Checked)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "UseBkg", UseBkg.Checked)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ScaFac", CDbl(ScaFac.Value))
        Opacity = 0
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "MTEXT,MULTILEADER")}))
        If SelRes.Status = PromptStatus.OK Then
            Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                    Dim WrkEnt As Entity = ThisTrx.GetObject(EntOid, OpenMode.ForWrite)
                    ' A multileader's text is a copy: it is masked, then given back.
                    Dim WrkMtx As MText = If(TypeOf WrkEnt Is MLeader, DirectCast(WrkEnt, MLeader).MText, DirectCast(WrkEnt, MText))
                    WrkMtx.BackgroundFill = MskOn.Checked
                    WrkMtx.UseBackgroundColor = UseBkg.Checked
                    WrkMtx.BackgroundScaleFactor = CDbl(ScaFac.Value)
                    If TypeOf WrkEnt Is MLeader Then DirectCast(WrkEnt, MLeader).MText = WrkMtx
                Next
                ThisTrx.Commit()
            End Using
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & SelRes.Value.GetObjectIds.Length & " Object(s) " & If(MskOn.Checked, "Masked", "Unmasked"))
        End If
        Close()
    End Sub

End Class
