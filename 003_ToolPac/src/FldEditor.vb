Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Shows the field code of a picked annotation for editing; OK gives the annotation the edited code as its field
''' (a new field when it had none).
''' </summary>
Public Class FldEditor
    ''' <summary>
    ''' Holds the annotation picked by PckBtn. It stays Null until a pick succeeds, and Accept_Click
    ''' checks it before writing anything.
    ''' </summary>
    Private FldOid As ObjectId = ObjectId.Null

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub PckBtn_Click(sender As Object, e As EventArgs) Handles PckBtn.Click
        ' The form is hidden while the user picks in the drawing and shown again whether or not
        ' the pick succeeded.
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(New PromptEntityOptions(vbLf & "DS> Select Annotation:"))
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        FldOid = EntRes.ObjectId
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim WrkEnt As Entity = ThisTrx.GetObject(FldOid, OpenMode.ForRead)
            ' When the entity has a field, the box shows the code of the field that GetField
            ' returns. Otherwise the box is empty, so the user can type a new code.
            CodTxt.Text = If(WrkEnt.HasFields, CType(ThisTrx.GetObject(WrkEnt.GetField, OpenMode.ForRead), Field).GetFieldCode, "")
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' With no pick, or a code that is blank or only spaces, the form closes without changing
        ' the drawing.
        If FldOid.IsNull OrElse CodTxt.Text.Trim = "" Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Annotation or Field Code !!!") : Close() : Exit Sub
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim WrkEnt As Entity = ThisTrx.GetObject(FldOid, OpenMode.ForWrite)
            ' The annotation gets a new field built from the box text. The field is evaluated
            ' before SetField, so the echoed value reflects the edited code.
            Dim NewFld As New Field(CodTxt.Text)
            NewFld.Evaluate()
            WrkEnt.SetField(NewFld)
            ThisTrx.AddNewlyCreatedDBObject(NewFld, True)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Field Set: " & NewFld.GetStringValue)
            ThisTrx.Commit()
        End Using
        Close()
    End Sub

End Class
