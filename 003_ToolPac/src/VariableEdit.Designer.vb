<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class VariableEdit
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.VarGrd = New System.Windows.Forms.DataGridView()
        Me.Cancel = New System.Windows.Forms.Button()
        CType(Me.VarGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'VarGrd
        '
        Me.VarGrd.AllowUserToAddRows = False
        Me.VarGrd.AllowUserToDeleteRows = False
        Me.VarGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.VarGrd.ColumnCount = 2
        Me.VarGrd.Columns(0).HeaderText = "Variable"
        Me.VarGrd.Columns(0).ReadOnly = True
        Me.VarGrd.Columns(1).HeaderText = "Value"
        Me.VarGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VarGrd.Name = "VarGrd"
        Me.VarGrd.RowHeadersVisible = False
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        '
        'VariableEdit
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 420)
        Me.Controls.Add(Me.VarGrd)
        Me.Controls.Add(Me.Cancel)
        Me.Name = "VariableEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "System Variables"
        CType(Me.VarGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents VarGrd As System.Windows.Forms.DataGridView
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
