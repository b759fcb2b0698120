<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class XrefManager
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.XrfGrd = New System.Windows.Forms.DataGridView()
        Me.XrfCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PthCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FndCol = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Detach = New System.Windows.Forms.Button()
        CType(Me.XrfGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'XrfGrd
        '
        Me.XrfGrd.AllowUserToAddRows = False
        Me.XrfGrd.AllowUserToDeleteRows = False
        Me.XrfGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.XrfGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.XrfCol, Me.PthCol, Me.FndCol})
        Me.XrfGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XrfGrd.Name = "XrfGrd"
        Me.XrfGrd.RowHeadersVisible = False
        '
        'XrfCol
        '
        Me.XrfCol.HeaderText = "Reference"
        Me.XrfCol.Name = "XrfCol"
        Me.XrfCol.ReadOnly = True
        '
        'PthCol
        '
        Me.PthCol.FillWeight = 200
        Me.PthCol.HeaderText = "Saved Path"
        Me.PthCol.Name = "PthCol"
        '
        'FndCol
        '
        Me.FndCol.FillWeight = 40
        Me.FndCol.HeaderText = "Found"
        Me.FndCol.Name = "FndCol"
        Me.FndCol.ReadOnly = True
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.Detach)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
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
        'Detach
        '
        Me.Detach.Name = "Detach"
        Me.Detach.Text = "Detach"
        '
        'XrefManager
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(480, 280)
        Me.Controls.Add(Me.XrfGrd)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "XrefManager"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Reference Manager"
        CType(Me.XrfGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents XrfGrd As System.Windows.Forms.DataGridView
    Friend WithEvents XrfCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PthCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FndCol As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Detach As System.Windows.Forms.Button
End Class
