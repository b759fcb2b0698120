<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LayManager
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LayGrd = New System.Windows.Forms.DataGridView()
        Me.LayNam = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LayOnn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.LayFrz = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.LayLok = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.BtnPnl = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        CType(Me.LayGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BtnPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'LayGrd
        '
        Me.LayGrd.AllowUserToAddRows = False
        Me.LayGrd.AllowUserToDeleteRows = False
        Me.LayGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.LayGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.LayNam, Me.LayOnn, Me.LayFrz, Me.LayLok})
        Me.LayGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayGrd.Name = "LayGrd"
        Me.LayGrd.RowHeadersVisible = False
        '
        'LayNam
        '
        Me.LayNam.FillWeight = 250.0!
        Me.LayNam.HeaderText = "Name"
        Me.LayNam.Name = "LayNam"
        '
        'LayOnn
        '
        Me.LayOnn.HeaderText = "On"
        Me.LayOnn.Name = "LayOnn"
        '
        'LayFrz
        '
        Me.LayFrz.HeaderText = "Frozen"
        Me.LayFrz.Name = "LayFrz"
        '
        'LayLok
        '
        Me.LayLok.HeaderText = "Locked"
        Me.LayLok.Name = "LayLok"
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
        'LayManager
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(420, 320)
        Me.Controls.Add(Me.LayGrd)
        Me.Controls.Add(Me.BtnPnl)
        Me.MinimizeBox = False
        Me.Name = "LayManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Layer Manager"
        CType(Me.LayGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BtnPnl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LayGrd As System.Windows.Forms.DataGridView
    Friend WithEvents LayNam As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LayOnn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents LayFrz As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents LayLok As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents BtnPnl As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
