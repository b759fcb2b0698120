<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DisFltKeyboard
    Inherits UserControl

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.KeyPnl = New FlowLayoutPanel()
        Me.KeyTxt = New TextBox()
        Me.KeyPnl.AutoScroll = True
        Me.KeyPnl.Dock = DockStyle.Fill
        Me.KeyPnl.Name = "KeyPnl"
        Me.KeyTxt.Dock = DockStyle.Top
        Me.KeyTxt.Name = "KeyTxt"
        Me.KeyTxt.ReadOnly = True
        Me.Controls.Add(Me.KeyPnl)
        Me.Controls.Add(Me.KeyTxt)
        Me.Name = "DisFltKeyboard"
        Me.Size = New Size(415, 185)
    End Sub

    Friend WithEvents KeyPnl As FlowLayoutPanel
    Friend WithEvents KeyTxt As TextBox
End Class
