<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DisFltRelative
    Inherits UserControl

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.RelPnl = New FlowLayoutPanel()
        Me.RelDis = New TextBox()
        Me.RelPnl.Dock = DockStyle.Fill
        Me.RelPnl.Name = "RelPnl"
        Me.RelDis.Dock = DockStyle.Top
        Me.RelDis.Name = "RelDis"
        Me.Controls.Add(Me.RelPnl)
        Me.Controls.Add(Me.RelDis)
        Me.Name = "DisFltRelative"
        Me.Size = New Size(75, 160)
    End Sub

    Friend WithEvents RelPnl As FlowLayoutPanel
    Friend WithEvents RelDis As TextBox
End Class
