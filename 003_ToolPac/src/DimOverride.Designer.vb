<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DimOverride
    Inherits Form

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.FrmLyo = New TableLayoutPanel()
        Me.OvrPre = New TextBox()
        Me.OvrSuf = New TextBox()
        Me.OvrBel = New TextBox()
        Me.BtnLyo = New FlowLayoutPanel()
        Me.Accept = New Button()
        Me.Cancel = New Button()
        Me.FrmLyo.ColumnCount = 2
        Me.FrmLyo.ColumnStyles.Add(New ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(New Label With {.Text = "Prefix", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 0)
        Me.FrmLyo.Controls.Add(Me.OvrPre, 1, 0)
        Me.FrmLyo.Controls.Add(New Label With {.Text = "Suffix", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 1)
        Me.FrmLyo.Controls.Add(Me.OvrSuf, 1, 1)
        Me.FrmLyo.Controls.Add(New Label With {.Text = "Below Line", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 2)
        Me.FrmLyo.Controls.Add(Me.OvrBel, 1, 2)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 1, 3)
        Me.FrmLyo.Dock = DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 4
        Me.OvrPre.Dock = DockStyle.Fill
        Me.OvrPre.Name = "OvrPre"
        Me.OvrSuf.Dock = DockStyle.Fill
        Me.OvrSuf.Name = "OvrSuf"
        Me.OvrBel.Dock = DockStyle.Fill
        Me.OvrBel.Name = "OvrBel"
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Name = "BtnLyo"
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(300, 130)
        Me.Controls.Add(Me.FrmLyo)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DimOverride"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Dimension Override"
    End Sub

    Friend WithEvents FrmLyo As TableLayoutPanel
    Friend WithEvents OvrPre As TextBox
    Friend WithEvents OvrSuf As TextBox
    Friend WithEvents OvrBel As TextBox
    Friend WithEvents BtnLyo As FlowLayoutPanel
    Friend WithEvents Accept As Button
    Friend WithEvents Cancel As Button
End Class
