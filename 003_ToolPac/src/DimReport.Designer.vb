<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DimReport
    Inherits Form

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.RepGrd = New DataGridView()
        Me.Cancel = New Button()
        CType(Me.RepGrd, ComponentModel.ISupportInitialize).BeginInit()
        Me.RepGrd.AllowUserToAddRows = False
        Me.RepGrd.AllowUserToDeleteRows = False
        Me.RepGrd.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.RepGrd.Columns.Add("RepSty", "Dimension Style")
        Me.RepGrd.Columns.Add("RepCnt", "Dimensions")
        Me.RepGrd.Columns.Add("RepOvr", "Text Overridden")
        Me.RepGrd.Dock = DockStyle.Fill
        Me.RepGrd.Name = "RepGrd"
        Me.RepGrd.ReadOnly = True
        Me.RepGrd.RowHeadersVisible = False
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Dock = DockStyle.Bottom
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        CType(Me.RepGrd, ComponentModel.ISupportInitialize).EndInit()
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(360, 240)
        Me.Controls.Add(Me.RepGrd)
        Me.Controls.Add(Me.Cancel)
        Me.Name = "DimReport"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Dimension Style Report"
    End Sub

    Friend WithEvents RepGrd As DataGridView
    Friend WithEvents Cancel As Button
End Class
