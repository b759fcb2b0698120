<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LayStateQsave
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.StaNam = New System.Windows.Forms.ComboBox()
        Me.BtnPnl = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.StaRes = New System.Windows.Forms.Button()
        Me.StaSav = New System.Windows.Forms.Button()
        Me.BtnPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'StaNam
        '
        Me.StaNam.Dock = System.Windows.Forms.DockStyle.Top
        Me.StaNam.Name = "StaNam"
        '
        'BtnPnl
        '
        Me.BtnPnl.AutoSize = True
        Me.BtnPnl.Controls.Add(Me.Cancel)
        Me.BtnPnl.Controls.Add(Me.StaRes)
        Me.BtnPnl.Controls.Add(Me.StaSav)
        Me.BtnPnl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnPnl.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnPnl.Name = "BtnPnl"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        '
        'StaRes
        '
        Me.StaRes.Name = "StaRes"
        Me.StaRes.Text = "Restore"
        '
        'StaSav
        '
        Me.StaSav.Name = "StaSav"
        Me.StaSav.Text = "Save"
        '
        'LayStateQsave
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(270, 64)
        Me.Controls.Add(Me.StaNam)
        Me.Controls.Add(Me.BtnPnl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LayStateQsave"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Quick Layer States"
        Me.BtnPnl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents StaNam As System.Windows.Forms.ComboBox
    Friend WithEvents BtnPnl As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents StaRes As System.Windows.Forms.Button
    Friend WithEvents StaSav As System.Windows.Forms.Button
End Class
