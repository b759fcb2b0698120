Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Labels a picked object with a new MText at a picked point whose field reads the chosen property of the object,
''' to the chosen precision, between the prefix and the suffix.
''' </summary>
Public Class FldLabelObj
    ''' <summary>
    ''' Registry key under ToolPac that holds the form's last choices. They are read on load and
    ''' written on Accept.
    ''' </summary>
    Private ObjKey As String = "AnnFldAdd"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' Restores the last property, precision, prefix and suffix. The defaults (Area, 2, empty,
        ' empty) apply when nothing is stored.
        PrpLst.SelectedItem = GenRegistry.RegGetValue("ToolPac", ObjKey, "PrpLst", "Area")
        PrcNum.Value = CDec(GenRegistry.RegGetValue("ToolPac", ObjKey, "PrcNum", 2))
        PreTxt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "PreTxt", "")
        SufTxt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "SufTxt", "")
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' With no property chosen, the form closes without saving choices or labeling anything.
        If PrpLst.SelectedItem Is Nothing Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Property Chosen !!!") : Close() : Exit Sub
        ' Choices are saved before the picks, so they are kept even when a pick is cancelled.
        GenRegistry.RegPutValue("ToolPac", ObjKey, "PrpLst", PrpLst.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "PrcNum", CInt(PrcNum.Value))
        GenRegistry.RegPutValue("ToolPac", ObjKey, "PreTxt", PreTxt.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "SufTxt", SufTxt.Text)
        ' The form is hidden for picking and not shown again, because it always closes at the end.
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(New PromptEntityOptions(vbLf & "DS> Object to Label:"))
        If EntRes.Status = PromptStatus.OK Then
            Dim PntRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> Label Location:"))
            If PntRes.Status = PromptStatus.OK Then
                ' Text properties take no precision switch.
                Dim FmtStr As String = If(PrpLst.Text = "Layer", "", " \f " & GenStrings.InQuotes("%pr" & CInt(PrcNum.Value), """"))
                ' The prefix and suffix sit outside the %< >% markers, so they stay plain text
                ' around the field. For example, prefix "A=" with Area reads A=%<\AcObjProp
                ' Object(%<\_ObjId id>%).Area \f ...>%.
                Dim FldCod As String = PreTxt.Text & "%<\AcObjProp Object(%<\_ObjId " & SupExtObjectId.AsString(EntRes.ObjectId) & ">%)." & PrpLst.Text & FmtStr & ">%" & SufTxt.Text
                Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim NewMtx As New MText
                    NewMtx.SetDatabaseDefaults()
                    NewMtx.Location = PntRes.Value
                    SupExtEditor.ActSpc().AppendEntity(NewMtx)
                    ThisTrx.AddNewlyCreatedDBObject(NewMtx, True)
                    Dim NewFld As New Field(FldCod)
                    ' Evaluating before the echo lets GetStringValue report the value the label
                    ' will show.
                    NewFld.Evaluate()
                    NewMtx.SetField(NewFld)
                    ThisTrx.AddNewlyCreatedDBObject(NewFld, True)
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Label: " & NewFld.GetStringValue)
                    ThisTrx.Commit()
                End Using
            End If
        End If
        ' Reached after every path, including cancelled picks, so the form always closes.
        Close()
    End Sub

End Class
