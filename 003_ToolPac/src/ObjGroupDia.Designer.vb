<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ObjGroupDia
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.GrpGrd = New System.Windows.Forms.DataGridView()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.GrpDel = New System.Windows.Forms.Button()
        CType(Me.GrpGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'GrpGrd
        '
        Me.GrpGrd.AllowUserToAddRows = False
        Me.GrpGrd.AllowUserToDeleteRows = False
        Me.GrpGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GrpGrd.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "GrpNam", .HeaderText = "Name", .ReadOnly = True})
        Me.GrpGrd.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "GrpDsc", .HeaderText = "Description"})
        Me.GrpGrd.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn With {.Name = "GrpSel", .HeaderText = "Selectable"})
        Me.GrpGrd.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "GrpCnt", .HeaderText = "Objects", .ReadOnly = True})
        Me.GrpGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GrpGrd.Name = "GrpGrd"
        Me.GrpGrd.RowHeadersVisible = False
        Me.GrpGrd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.GrpDel)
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
        'GrpDel
        '
        Me.GrpDel.Name = "GrpDel"
        Me.GrpDel.Text = "Delete"
        '
        'ObjGroupDia
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(460, 300)
        Me.Controls.Add(Me.GrpGrd)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "ObjGroupDia"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Group Manager"
        CType(Me.GrpGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents GrpGrd As System.Windows.Forms.DataGridView
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents GrpDel As System.Windows.Forms.Button
End Class
