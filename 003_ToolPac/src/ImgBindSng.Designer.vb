<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgBindSng
    Inherits Form

    Private Sub InitializeComponent()
        Me.PrmLyo = New TableLayoutPanel()
        Me.Label1 = New Label()
        Me.SrcFil = New TextBox()
        Me.SrcBrw = New Button()
        Me.Label2 = New Label()
        Me.BlkTxt = New TextBox()
        Me.InsChk = New CheckBox()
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
        Me.PrmLyo.Controls.Add(Me.Label2, 0, 1)
        Me.PrmLyo.Controls.Add(Me.BlkTxt, 1, 1)
        Me.PrmLyo.Controls.Add(Me.InsChk, 1, 2)
        Me.PrmLyo.Dock = DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 3
        Me.Label1.Anchor = AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Image File"
        Me.SrcFil.Dock = DockStyle.Fill
        Me.SrcFil.Name = "SrcFil"
        Me.SrcBrw.AutoSize = True
        Me.SrcBrw.Name = "SrcBrw"
        Me.SrcBrw.Text = "..."
        Me.Label2.Anchor = AnchorStyles.Left
        Me.Label2.AutoSize = True
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Block Name"
        Me.BlkTxt.Dock = DockStyle.Fill
        Me.BlkTxt.Name = "BlkTxt"
        Me.InsChk.AutoSize = True
        Me.InsChk.Name = "InsChk"
        Me.InsChk.Text = "Insert Block"
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Dock = DockStyle.Bottom
        Me.BtnLyo.FlowDirection = FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(420, 130)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImgBindSng"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Bind Image to Block"
    End Sub

    Friend WithEvents PrmLyo As TableLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents SrcFil As TextBox
    Friend WithEvents SrcBrw As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents BlkTxt As TextBox
    Friend WithEvents InsChk As CheckBox
    Friend WithEvents BtnLyo As FlowLayoutPanel
    Friend WithEvents Cancel As Button
    Friend WithEvents Accept As Button
End Class
