Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Adds text to the dimensions selected after OK: a prefix and a suffix around the measurement ("&lt;&gt;") and a
''' line below the dimension line ("\X"). The texts are kept for next time.
''' </summary>
Public Class DimOverride

    ''' <summary>
    ''' Registry subkey under "ToolPac" that holds the three texts; the load and Accept handlers
    ''' read and write the same value names under it.
    ''' </summary>
    Private ObjKey As String = "DimOvrAdd"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' With nothing saved yet, each box starts empty.
        OvrPre.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "OvrPre", "")
        OvrSuf.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "OvrSuf", "")
        OvrBel.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "OvrBel", "")
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' The texts are saved before the selection prompt, so they are kept even when the
        ' selection is cancelled.
        GenRegistry.RegPutValue("ToolPac", ObjKey, "OvrPre", OvrPre.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "OvrSuf", OvrSuf.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "OvrBel", OvrBel.Text)
        Dim Edt As Editor = SupExtEditor.ActEdt
        SupExtEditor.FormHide(Edt, Me, False)
        Dim SelRes As PromptSelectionResult = Edt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "DIMENSION")}))
        If SelRes.Status = PromptStatus.OK Then
            ' Example: prefix "ca. ", suffix " mm" and below "TYP" give "ca. <> mm\XTYP"; with
            ' below empty no "\X" is added, and with all three empty the text is just "<>".
            Dim OvrTxt As String = OvrPre.Text & "<>" & OvrSuf.Text & If(OvrBel.Text = "", "", "\X" & OvrBel.Text)
            Using Trn As Transaction = Edt.Document.TransactionManager.StartTransaction
                For Each DimOid As ObjectId In SelRes.Value.GetObjectIds
                    ' Every selected dimension gets the same text, and it replaces whatever text
                    ' the dimension had before.
                    CType(Trn.GetObject(DimOid, OpenMode.ForWrite), Dimension).DimensionText = OvrTxt
                Next
                Trn.Commit()
            End Using
            SupExtEditor.EchoString(Edt, "DS> " & SelRes.Value.GetObjectIds.Length & " Dimension(s) Overridden.")
        End If
        ' The dialog closes with OK whether or not the selection succeeded.
        DialogResult = DialogResult.OK
    End Sub

End Class
