Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Quick custom field palette: the list holds the custom properties of the active drawing (read again on Refresh);
''' Insert places a new MText at a picked point whose field shows the chosen property.
''' </summary>
Public Class FldQuickCustom

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub RefBtn_Click(sender As Object, e As EventArgs) Handles RefBtn.Click, Me.Load
        PrpLst.Items.Clear()
        PrpLst.Items.AddRange(DwgCmdUtils.PropsRead(SupExtDatabase.ActDbs).Where(Function(PrpItm) PrpItm.Cus).Select(Function(PrpItm) PrpItm.Nam).ToArray)
    End Sub

    Private Sub InsBtn_Click(sender As Object, e As EventArgs) Handles InsBtn.Click
        If PrpLst.SelectedItem Is Nothing Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Custom Property Chosen !!!") : Exit Sub
        Dim PntRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> Mtext Location:"))
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Using DocLck = SupExtEditor.ActEdt.Document.LockDocument, ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim NewMtx As New MText
            NewMtx.SetDatabaseDefaults()
            NewMtx.Location = PntRes.Value
            SupExtEditor.ActSpc().AppendEntity(NewMtx)
            ThisTrx.AddNewlyCreatedDBObject(NewMtx, True)
            Dim NewFld As New Field("%<\AcVar CustomDP." & CStr(PrpLst.SelectedItem) & ">%")
            NewMtx.SetField(NewFld)
            ThisTrx.AddNewlyCreatedDBObject(NewFld, True)
            ' A drawing property is read from the drawing the field is in, so it is evaluated once there.
            NewFld.Evaluate()
            ThisTrx.Commit()
        End Using
    End Sub

End Class
