<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AnnEditMulti
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TxtGrd = New System.Windows.Forms.DataGridView()
        Me.ColTyp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColTxt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.SelBtn = New System.Windows.Forms.Button()
        CType(Me.TxtGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TxtGrd
        '
        Me.TxtGrd.AllowUserToAddRows = False
        Me.TxtGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TxtGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColTyp, Me.ColTxt})
        Me.TxtGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtGrd.Name = "TxtGrd"
        Me.TxtGrd.RowHeadersVisible = False
        '
        'ColTyp
        '
        Me.ColTyp.FillWeight = 25.0!
        Me.ColTyp.HeaderText = "Object"
        Me.ColTyp.Name = "ColTyp"
        Me.ColTyp.ReadOnly = True
        '
        'ColTxt
        '
        Me.ColTxt.HeaderText = "Text"
        Me.ColTxt.Name = "ColTxt"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.SelBtn)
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
        'SelBtn
        '
        Me.SelBtn.Name = "SelBtn"
        Me.SelBtn.Text = "Select"
        '
        'AnnEditMulti
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(480, 320)
        Me.Controls.Add(Me.TxtGrd)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "AnnEditMulti"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Edit Multiple Annotations"
        CType(Me.TxtGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents TxtGrd As System.Windows.Forms.DataGridView
    Friend WithEvents ColTyp As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColTxt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents SelBtn As System.Windows.Forms.Button
End Class
