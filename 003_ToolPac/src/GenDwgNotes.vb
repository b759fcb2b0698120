Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>GenDwgNot: notes kept with the drawing, in the comments of its properties; OK stores the edited text.</summary>
Public Class GenDwgNotes

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        TxtBox.Text = New DatabaseSummaryInfoBuilder(ActDbs.SummaryInfo).Comments
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim SumBld As New DatabaseSummaryInfoBuilder(ActDbs.SummaryInfo) With {.Comments = TxtBox.Text}
        ActDbs.SummaryInfo = SumBld.ToDatabaseSummaryInfo
        DialogResult = DialogResult.OK
    End Sub

End Class
