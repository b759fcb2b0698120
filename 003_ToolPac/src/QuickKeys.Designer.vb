<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class QuickKeys
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.KeyGrd = New System.Windows.Forms.DataGridView()
        Me.BtnPnl = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        CType(Me.KeyGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BtnPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'KeyGrd
        '
        Me.KeyGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.KeyGrd.ColumnCount = 2
        Me.KeyGrd.Columns(0).HeaderText = "Key"
        Me.KeyGrd.Columns(1).HeaderText = "Command"
        Me.KeyGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyGrd.Name = "KeyGrd"
        Me.KeyGrd.RowHeadersVisible = False
        '
        'BtnPnl
        '
        Me.BtnPnl.AutoSize = True
        Me.BtnPnl.Controls.Add(Me.Cancel)
        Me.BtnPnl.Controls.Add(Me.Accept)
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
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        '
        'QuickKeys
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(320, 300)
        Me.Controls.Add(Me.KeyGrd)
        Me.Controls.Add(Me.BtnPnl)
        Me.Name = "QuickKeys"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Quick Keys"
        CType(Me.KeyGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BtnPnl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents KeyGrd As System.Windows.Forms.DataGridView
    Friend WithEvents BtnPnl As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
