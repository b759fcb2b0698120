<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgExifEditor
    Inherits Form

    Private Sub InitializeComponent()
        Me.PrmLyo = New TableLayoutPanel()
        Me.Label1 = New Label()
        Me.SrcFil = New TextBox()
        Me.SrcBrw = New Button()
        Me.TagGrd = New DataGridView()
        Me.TagCol = New DataGridViewTextBoxColumn()
        Me.ValCol = New DataGridViewTextBoxColumn()
        Me.ResMsg = New Label()
        Me.BtnLyo = New FlowLayoutPanel()
        Me.Cancel = New Button()
        Me.Accept = New Button()
        Me.PrmLyo.ColumnCount = 3
        Me.PrmLyo.ColumnStyles.Add(New ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.PrmLyo.ColumnStyles.Add(New ColumnStyle())
        Me.PrmLyo.Controls.Add(Me.Label1, 0, 0)
        Me.PrmLyo.Controls.Add(Me.SrcFil, 1, 0)
        Me.PrmLyo.Controls.Add(Me.SrcBrw, 2, 0)
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.Dock = DockStyle.Top
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 1
        Me.Label1.Anchor = AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Image File"
        Me.SrcFil.Dock = DockStyle.Fill
        Me.SrcFil.Name = "SrcFil"
        Me.SrcBrw.AutoSize = True
        Me.SrcBrw.Name = "SrcBrw"
        Me.SrcBrw.Text = "..."
        Me.TagGrd.AllowUserToAddRows = False
        Me.TagGrd.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.TagGrd.Columns.AddRange(New DataGridViewColumn() {Me.TagCol, Me.ValCol})
        Me.TagGrd.Dock = DockStyle.Fill
        Me.TagGrd.Name = "TagGrd"
        Me.TagGrd.RowHeadersVisible = False
        Me.TagCol.HeaderText = "Tag"
        Me.TagCol.Name = "TagCol"
        Me.TagCol.ReadOnly = True
        Me.ValCol.FillWeight = 300
        Me.ValCol.HeaderText = "Value"
        Me.ValCol.Name = "ValCol"
        Me.ResMsg.AutoSize = True
        Me.ResMsg.Name = "ResMsg"
        Me.ResMsg.Padding = New Padding(0, 8, 0, 0)
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.ResMsg)
        Me.BtnLyo.Dock = DockStyle.Bottom
        Me.BtnLyo.FlowDirection = FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "Save"
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(420, 280)
        Me.Controls.Add(Me.TagGrd)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "ImgExifEditor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac EXIF Editor"
    End Sub

    Friend WithEvents PrmLyo As TableLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents SrcFil As TextBox
    Friend WithEvents SrcBrw As Button
    Friend WithEvents TagGrd As DataGridView
    Friend WithEvents TagCol As DataGridViewTextBoxColumn
    Friend WithEvents ValCol As DataGridViewTextBoxColumn
    Friend WithEvents ResMsg As Label
    Friend WithEvents BtnLyo As FlowLayoutPanel
    Friend WithEvents Cancel As Button
    Friend WithEvents Accept As Button
End Class
