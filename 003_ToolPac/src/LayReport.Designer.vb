<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LayReport
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.RepTxt = New System.Windows.Forms.TextBox()
        Me.BtnPnl = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.RepSav = New System.Windows.Forms.Button()
        Me.BtnPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'RepTxt
        '
        Me.RepTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RepTxt.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.RepTxt.Multiline = True
        Me.RepTxt.Name = "RepTxt"
        Me.RepTxt.ReadOnly = True
        Me.RepTxt.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.RepTxt.WordWrap = False
        '
        'BtnPnl
        '
        Me.BtnPnl.AutoSize = True
        Me.BtnPnl.Controls.Add(Me.Cancel)
        Me.BtnPnl.Controls.Add(Me.RepSav)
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
        'RepSav
        '
        Me.RepSav.Name = "RepSav"
        Me.RepSav.Text = "Save"
        '
        'LayReport
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(460, 320)
        Me.Controls.Add(Me.RepTxt)
        Me.Controls.Add(Me.BtnPnl)
        Me.MinimizeBox = False
        Me.Name = "LayReport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Layer Report"
        Me.BtnPnl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents RepTxt As System.Windows.Forms.TextBox
    Friend WithEvents BtnPnl As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents RepSav As System.Windows.Forms.Button
End Class
