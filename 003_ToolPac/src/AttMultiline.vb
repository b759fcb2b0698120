Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' The value of a picked attribute edited on several lines: OK writes it back, as a multiline attribute when it has
''' more than one line (or was one already), its lines joined by paragraph breaks.
''' </summary>
Public Class AttMultiline
    ''' <summary>
    ''' Holds the last successful pick and stays Null until then; Accept refuses to write while it
    ''' is Null. Picking a non-attribute leaves the previous id in place.
    ''' </summary>
    Private AttOid As ObjectId = ObjectId.Null

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub AttSel_Click(sender As Object, e As EventArgs) Handles AttSel.Click
        ' A nested pick lets the user select an attribute inside an insert rather than the insert
        ' itself.
        Dim PikRes As PromptNestedEntityResult = SupExtEditor.ActEdt.GetNestedEntity(New PromptNestedEntityOptions(vbLf & "DS> Select Attribute:"))
        If PikRes.Status <> PromptStatus.OK Then Exit Sub
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim AttRef As AttributeReference = TryCast(WrkTrn.GetObject(PikRes.ObjectId, OpenMode.ForRead), AttributeReference)
            If AttRef Is Nothing Then AttTag.Text = "Not An Attribute!" : Exit Sub
            AttOid = PikRes.ObjectId : AttTag.Text = AttRef.Tag
            ' Multiline contents mark paragraph breaks with "\P". These become line breaks so each
            ' paragraph shows as its own text box line, the reverse of the join in Accept.
            ' Example: "A\PB" shows as the two lines A and B.
            AttTxt.Text = If(AttRef.IsMTextAttribute, AttRef.MTextAttribute.Contents.Replace("\P", vbCrLf), AttRef.TextString)
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If AttOid.IsNull Then AttTag.Text = "No Attribute Selected!" : Exit Sub
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim AttRef As AttributeReference = WrkTrn.GetObject(AttOid, OpenMode.ForWrite)
            ' A single line written to a plain attribute stays plain. Two or more lines, or an
            ' attribute that is already multiline, go into the multiline contents.
            If AttRef.IsMTextAttribute OrElse AttTxt.Lines.Length > 1 Then
                Dim MtxAtt As MText = AttRef.MTextAttribute
                MtxAtt.Contents = String.Join("\P", AttTxt.Lines)
                ' The MText is taken, given the joined contents and assigned back, which stores
                ' the new contents in the attribute.
                AttRef.MTextAttribute = MtxAtt
            Else
                AttRef.TextString = AttTxt.Text
            End If
            WrkTrn.Commit()
        End Using
        DialogResult = DialogResult.OK
    End Sub

End Class
