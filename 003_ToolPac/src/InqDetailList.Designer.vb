<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class InqDetailList
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DetGrd = New System.Windows.Forms.DataGridView()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.ObjSel = New System.Windows.Forms.Button()
        CType(Me.DetGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'DetGrd
        '
        Me.DetGrd.AllowUserToAddRows = False
        Me.DetGrd.AllowUserToDeleteRows = False
        Me.DetGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DetGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetGrd.MultiSelect = False
        Me.DetGrd.Name = "DetGrd"
        Me.DetGrd.ReadOnly = True
        Me.DetGrd.RowHeadersVisible = False
        Me.DetGrd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.ObjSel)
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
        'ObjSel
        '
        Me.ObjSel.Name = "ObjSel"
        Me.ObjSel.Text = "< Select"
        '
        'InqDetailList
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Accept
        Me.ClientSize = New System.Drawing.Size(400, 360)
        Me.Controls.Add(Me.DetGrd)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "InqDetailList"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Object Detail List"
        CType(Me.DetGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents DetGrd As System.Windows.Forms.DataGridView
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents ObjSel As System.Windows.Forms.Button
End Class
