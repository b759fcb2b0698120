Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>GenLtpScl: the drawing's global linetype scale (LTSCALE) and the scale of new objects (CELTSCALE).</summary>
Public Class LtypeScale

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' The boxes start with the drawing's present LTSCALE and CELTSCALE values.
        LtsVal.Text = CStr(ActDbs.Ltscale)
        CelVal.Text = CStr(ActDbs.Celtscale)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim LtsDbl As Double = ToDouble(LtsVal.Text), CelDbl As Double = ToDouble(CelVal.Text)
        ' Both values must be above zero, and neither value is written unless both pass.
        If LtsDbl <= 0 OrElse CelDbl <= 0 Then MsgBox("Scales Must Be Numbers Above Zero!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ActDbs.Ltscale = LtsDbl
        ActDbs.Celtscale = CelDbl
        EchoString(ActEdt, "DS> LTSCALE: " & LtsDbl & "  CELTSCALE: " & CelDbl)
        ' On a form shown with ShowDialog, setting DialogResult closes it.
        DialogResult = DialogResult.OK
    End Sub

End Class
