''' <summary>
''' Floating relative point palette: each button sends "@distance&lt;angle" to the command line of the active drawing,
''' the distance typed at the top, the angle (degrees) the button's own, for the point prompt that is waiting.
''' </summary>
Public Class DisFltRelative

    Public Sub New()
        InitializeComponent()
        RelDis.Text = GenRegistry.RegGetValue("ToolPac", "DisFltRel", "RelDis", "1")
        For AngDeg As Integer = 0 To 315 Step 45
            Dim AngBtn As New Button With {.Text = AngDeg.ToString, .Width = 34, .Height = 25, .Margin = New Padding(1)}
            AddHandler AngBtn.Click, AddressOf Rel_Click
            RelPnl.Controls.Add(AngBtn)
        Next
    End Sub

    Private Sub Rel_Click(sender As Object, e As EventArgs)
        Dim RelVal As Double
        If Not Double.TryParse(RelDis.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, RelVal) Then RelDis.Focus() : Exit Sub
        GenRegistry.RegPutValue("ToolPac", "DisFltRel", "RelDis", RelDis.Text)
        SupExtEditor.SendCommand(SupExtEditor.ActEdt, "@" & RelDis.Text & "<" & CType(sender, Button).Text & vbLf, True, False, True)
    End Sub

End Class
