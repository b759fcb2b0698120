<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LayStateComp
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.StaNam = New System.Windows.Forms.ComboBox()
        Me.DifLst = New System.Windows.Forms.ListBox()
        Me.BtnPnl = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.StaCmp = New System.Windows.Forms.Button()
        Me.BtnPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'StaNam
        '
        Me.StaNam.Dock = System.Windows.Forms.DockStyle.Top
        Me.StaNam.Name = "StaNam"
        '
        'DifLst
        '
        Me.DifLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DifLst.IntegralHeight = False
        Me.DifLst.Name = "DifLst"
        '
        'BtnPnl
        '
        Me.BtnPnl.AutoSize = True
        Me.BtnPnl.Controls.Add(Me.Cancel)
        Me.BtnPnl.Controls.Add(Me.StaCmp)
        Me.BtnPnl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnPnl.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnPnl.Name = "BtnPnl"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        '
        'StaCmp
        '
        Me.StaCmp.Name = "StaCmp"
        Me.StaCmp.Text = "Compare"
        '
        'LayStateComp
        '
        Me.AcceptButton = Me.StaCmp
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(320, 260)
        Me.Controls.Add(Me.DifLst)
        Me.Controls.Add(Me.StaNam)
        Me.Controls.Add(Me.BtnPnl)
        Me.MinimizeBox = False
        Me.Name = "LayStateComp"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Layer State Compare"
        Me.BtnPnl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents StaNam As System.Windows.Forms.ComboBox
    Friend WithEvents DifLst As System.Windows.Forms.ListBox
    Friend WithEvents BtnPnl As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents StaCmp As System.Windows.Forms.Button
End Class
