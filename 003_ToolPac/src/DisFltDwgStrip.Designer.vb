<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DisFltDwgStrip
    Inherits UserControl

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DwgPnl = New FlowLayoutPanel()
        Me.DwgPnl.AutoScroll = True
        Me.DwgPnl.Dock = DockStyle.Fill
        Me.DwgPnl.Name = "DwgPnl"
        Me.Controls.Add(Me.DwgPnl)
        Me.Name = "DisFltDwgStrip"
        Me.Size = New Size(400, 35)
    End Sub

    Friend WithEvents DwgPnl As FlowLayoutPanel
End Class
