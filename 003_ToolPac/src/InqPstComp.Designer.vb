<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class InqPstComp
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.CmpGrd = New System.Windows.Forms.DataGridView()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.FstSel = New System.Windows.Forms.Button()
        Me.SecSel = New System.Windows.Forms.Button()
        CType(Me.CmpGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'CmpGrd
        '
        Me.CmpGrd.AllowUserToAddRows = False
        Me.CmpGrd.AllowUserToDeleteRows = False
        Me.CmpGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.CmpGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmpGrd.MultiSelect = False
        Me.CmpGrd.Name = "CmpGrd"
        Me.CmpGrd.ReadOnly = True
        Me.CmpGrd.RowHeadersVisible = False
        Me.CmpGrd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.SecSel)
        Me.BtnLyo.Controls.Add(Me.FstSel)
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
        'FstSel
        '
        Me.FstSel.Name = "FstSel"
        Me.FstSel.Text = "< First"
        '
        'SecSel
        '
        Me.SecSel.Name = "SecSel"
        Me.SecSel.Text = "< Second"
        '
        'InqPstComp
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Accept
        Me.ClientSize = New System.Drawing.Size(400, 360)
        Me.Controls.Add(Me.CmpGrd)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "InqPstComp"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Profile Section Compare"
        CType(Me.CmpGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents CmpGrd As System.Windows.Forms.DataGridView
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents FstSel As System.Windows.Forms.Button
    Friend WithEvents SecSel As System.Windows.Forms.Button
End Class
