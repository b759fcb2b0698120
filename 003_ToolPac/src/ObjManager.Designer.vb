<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ObjManager
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ObjGrd = New System.Windows.Forms.DataGridView()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.ObjSel = New System.Windows.Forms.Button()
        Me.ObjDel = New System.Windows.Forms.Button()
        CType(Me.ObjGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'ObjGrd
        '
        Me.ObjGrd.AllowUserToAddRows = False
        Me.ObjGrd.AllowUserToDeleteRows = False
        Me.ObjGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ObjGrd.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "ObjTyp", .HeaderText = "Object Type"})
        Me.ObjGrd.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "ObjCnt", .HeaderText = "Count"})
        Me.ObjGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjGrd.Name = "ObjGrd"
        Me.ObjGrd.ReadOnly = True
        Me.ObjGrd.RowHeadersVisible = False
        Me.ObjGrd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.ObjSel)
        Me.BtnLyo.Controls.Add(Me.ObjDel)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        '
        'ObjSel
        '
        Me.ObjSel.Name = "ObjSel"
        Me.ObjSel.Text = "Select"
        '
        'ObjDel
        '
        Me.ObjDel.Name = "ObjDel"
        Me.ObjDel.Text = "Erase"
        '
        'ObjManager
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 320)
        Me.Controls.Add(Me.ObjGrd)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "ObjManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Object Manager"
        CType(Me.ObjGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents ObjGrd As System.Windows.Forms.DataGridView
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents ObjSel As System.Windows.Forms.Button
    Friend WithEvents ObjDel As System.Windows.Forms.Button
End Class
