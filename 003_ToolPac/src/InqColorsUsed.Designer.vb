<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class InqColorsUsed
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ColGrd = New System.Windows.Forms.DataGridView()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.ColSel = New System.Windows.Forms.Button()
        CType(Me.ColGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'ColGrd
        '
        Me.ColGrd.AllowUserToAddRows = False
        Me.ColGrd.AllowUserToDeleteRows = False
        Me.ColGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ColGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColGrd.MultiSelect = False
        Me.ColGrd.Name = "ColGrd"
        Me.ColGrd.ReadOnly = True
        Me.ColGrd.RowHeadersVisible = False
        Me.ColGrd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.ColSel)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Accept
        '
        Me.Accept.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        '
        'ColSel
        '
        Me.ColSel.Name = "ColSel"
        Me.ColSel.Text = "Select"
        '
        'InqColorsUsed
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Accept
        Me.ClientSize = New System.Drawing.Size(400, 360)
        Me.Controls.Add(Me.ColGrd)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "InqColorsUsed"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Colors Used"
        CType(Me.ColGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents ColGrd As System.Windows.Forms.DataGridView
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents ColSel As System.Windows.Forms.Button
End Class
