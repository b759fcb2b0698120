<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LayProperties
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrpPnl = New System.Windows.Forms.FlowLayoutPanel()
        Me.LayNam = New System.Windows.Forms.ComboBox()
        Me.ColLbl = New System.Windows.Forms.Label()
        Me.LayCol = New System.Windows.Forms.NumericUpDown()
        Me.LayPlt = New System.Windows.Forms.CheckBox()
        Me.BtnPnl = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        CType(Me.LayCol, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PrpPnl.SuspendLayout()
        Me.BtnPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrpPnl
        '
        Me.PrpPnl.Controls.Add(Me.LayNam)
        Me.PrpPnl.Controls.Add(Me.ColLbl)
        Me.PrpPnl.Controls.Add(Me.LayCol)
        Me.PrpPnl.Controls.Add(Me.LayPlt)
        Me.PrpPnl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrpPnl.Name = "PrpPnl"
        '
        'LayNam
        '
        Me.LayNam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LayNam.Name = "LayNam"
        Me.LayNam.Size = New System.Drawing.Size(250, 21)
        '
        'ColLbl
        '
        Me.ColLbl.AutoSize = True
        Me.ColLbl.Name = "ColLbl"
        Me.ColLbl.Text = "Color:"
        '
        'LayCol
        '
        Me.LayCol.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.LayCol.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.LayCol.Name = "LayCol"
        Me.LayCol.Size = New System.Drawing.Size(60, 20)
        Me.LayCol.Value = New Decimal(New Integer() {7, 0, 0, 0})
        '
        'LayPlt
        '
        Me.LayPlt.AutoSize = True
        Me.LayPlt.Name = "LayPlt"
        Me.LayPlt.Text = "Plot"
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
        'LayProperties
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(270, 96)
        Me.Controls.Add(Me.PrpPnl)
        Me.Controls.Add(Me.BtnPnl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LayProperties"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Layer Properties"
        CType(Me.LayCol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PrpPnl.ResumeLayout(False)
        Me.PrpPnl.PerformLayout()
        Me.BtnPnl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PrpPnl As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents LayNam As System.Windows.Forms.ComboBox
    Friend WithEvents ColLbl As System.Windows.Forms.Label
    Friend WithEvents LayCol As System.Windows.Forms.NumericUpDown
    Friend WithEvents LayPlt As System.Windows.Forms.CheckBox
    Friend WithEvents BtnPnl As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
