<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ObjPropGrid
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrpObj = New System.Windows.Forms.ComboBox()
        Me.PrpGrd = New System.Windows.Forms.PropertyGrid()
        Me.PrpBar = New System.Windows.Forms.FlowLayoutPanel()
        Me.PrpCan = New System.Windows.Forms.Button()
        Me.PrpOk = New System.Windows.Forms.Button()
        Me.PrpBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrpObj
        '
        Me.PrpObj.Dock = System.Windows.Forms.DockStyle.Top
        Me.PrpObj.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PrpObj.Name = "PrpObj"
        '
        'PrpGrd
        '
        Me.PrpGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrpGrd.Name = "PrpGrd"
        Me.PrpGrd.ToolbarVisible = False
        '
        'PrpBar
        '
        Me.PrpBar.AutoSize = True
        Me.PrpBar.Controls.AddRange(New System.Windows.Forms.Control() {Me.PrpCan, Me.PrpOk})
        Me.PrpBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PrpBar.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.PrpBar.Name = "PrpBar"
        '
        'PrpCan
        '
        Me.PrpCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.PrpCan.Name = "PrpCan"
        Me.PrpCan.Text = "Cancel"
        '
        'PrpOk
        '
        Me.PrpOk.Name = "PrpOk"
        Me.PrpOk.Text = "OK"
        '
        'ObjPropGrid
        '
        Me.AcceptButton = Me.PrpOk
        Me.CancelButton = Me.PrpCan
        Me.ClientSize = New System.Drawing.Size(340, 460)
        Me.Controls.Add(Me.PrpGrd)
        Me.Controls.Add(Me.PrpObj)
        Me.Controls.Add(Me.PrpBar)
        Me.MinimizeBox = False
        Me.Name = "ObjPropGrid"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Object Properties"
        Me.PrpBar.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PrpObj As System.Windows.Forms.ComboBox
    Friend WithEvents PrpGrd As System.Windows.Forms.PropertyGrid
    Friend WithEvents PrpBar As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents PrpCan As System.Windows.Forms.Button
    Friend WithEvents PrpOk As System.Windows.Forms.Button
End Class
