<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AnnKeyNotes
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.KeyGrd = New System.Windows.Forms.DataGridView()
        Me.KeyCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NotCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.KeyIns = New System.Windows.Forms.Button()
        Me.KeyLeg = New System.Windows.Forms.Button()
        CType(Me.KeyGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'KeyGrd
        '
        Me.KeyGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.KeyGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.KeyCol, Me.NotCol})
        Me.KeyGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KeyGrd.Name = "KeyGrd"
        Me.KeyGrd.RowHeadersVisible = False
        Me.KeyGrd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'KeyCol
        '
        Me.KeyCol.FillWeight = 25.0!
        Me.KeyCol.HeaderText = "Key"
        Me.KeyCol.Name = "KeyCol"
        '
        'NotCol
        '
        Me.NotCol.HeaderText = "Note"
        Me.NotCol.Name = "NotCol"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.KeyIns)
        Me.BtnLyo.Controls.Add(Me.KeyLeg)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.Name = "BtnLyo"
        '
        'KeyIns
        '
        Me.KeyIns.AutoSize = True
        Me.KeyIns.Name = "KeyIns"
        Me.KeyIns.Text = "Place Key"
        '
        'KeyLeg
        '
        Me.KeyLeg.AutoSize = True
        Me.KeyLeg.Name = "KeyLeg"
        Me.KeyLeg.Text = "Legend"
        '
        'AnnKeyNotes
        '
        Me.Controls.Add(Me.KeyGrd)
        Me.Controls.Add(Me.BtnLyo)
        Me.Name = "AnnKeyNotes"
        Me.Size = New System.Drawing.Size(200, 500)
        CType(Me.KeyGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents KeyGrd As System.Windows.Forms.DataGridView
    Friend WithEvents KeyCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NotCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents KeyIns As System.Windows.Forms.Button
    Friend WithEvents KeyLeg As System.Windows.Forms.Button
End Class
