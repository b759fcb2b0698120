<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DrawGridGen
    Inherits Form

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.FrmLyo = New TableLayoutPanel()
        Me.PrmFrm = New GroupBox()
        Me.PrmLyo = New TableLayoutPanel()
        Me.BegHor = New TextBox()
        Me.BegVer = New TextBox()
        Me.EndHor = New TextBox()
        Me.EndVer = New TextBox()
        Me.SpcHor = New TextBox()
        Me.SpcVer = New TextBox()
        Me.GrdLay = New ComboBox()
        Me.PntSel = New Button()
        Me.BtnLyo = New TableLayoutPanel()
        Me.Accept = New Button()
        Me.Cancel = New Button()
        Me.ShoHlp = New Button()
        Me.FrmLyo.ColumnCount = 1
        Me.FrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(Me.PrmFrm, 0, 0)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 1)
        Me.FrmLyo.Dock = DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 2
        Me.FrmLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New RowStyle())
        Me.PrmFrm.Controls.Add(Me.PrmLyo)
        Me.PrmFrm.Dock = DockStyle.Fill
        Me.PrmFrm.Name = "PrmFrm"
        Me.PrmFrm.Text = "Grid Parameters"
        Me.PrmLyo.ColumnCount = 3
        Me.PrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 90.0!))
        Me.PrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        Me.PrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        Me.PrmLyo.Controls.Add(New Label With {.Text = "Lower Left:", .Anchor = AnchorStyles.Right, .AutoSize = True}, 0, 0)
        Me.PrmLyo.Controls.Add(Me.BegHor, 1, 0)
        Me.PrmLyo.Controls.Add(Me.BegVer, 2, 0)
        Me.PrmLyo.Controls.Add(New Label With {.Text = "Upper Right:", .Anchor = AnchorStyles.Right, .AutoSize = True}, 0, 1)
        Me.PrmLyo.Controls.Add(Me.EndHor, 1, 1)
        Me.PrmLyo.Controls.Add(Me.EndVer, 2, 1)
        Me.PrmLyo.Controls.Add(New Label With {.Text = "Spacing:", .Anchor = AnchorStyles.Right, .AutoSize = True}, 0, 2)
        Me.PrmLyo.Controls.Add(Me.SpcHor, 1, 2)
        Me.PrmLyo.Controls.Add(Me.SpcVer, 2, 2)
        Me.PrmLyo.Controls.Add(New Label With {.Text = "Layer:", .Anchor = AnchorStyles.Right, .AutoSize = True}, 0, 3)
        Me.PrmLyo.Controls.Add(Me.GrdLay, 1, 3)
        Me.PrmLyo.SetColumnSpan(Me.GrdLay, 2)
        Me.PrmLyo.Controls.Add(Me.PntSel, 1, 4)
        Me.PrmLyo.Dock = DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 5
        ' the fields: X in the middle column, Y in the right one
        Me.BegHor.Dock = DockStyle.Fill
        Me.BegHor.Name = "BegHor"
        Me.BegHor.Text = "0"
        Me.BegVer.Dock = DockStyle.Fill
        Me.BegVer.Name = "BegVer"
        Me.BegVer.Text = "0"
        Me.EndHor.Dock = DockStyle.Fill
        Me.EndHor.Name = "EndHor"
        Me.EndHor.Text = "100"
        Me.EndVer.Dock = DockStyle.Fill
        Me.EndVer.Name = "EndVer"
        Me.EndVer.Text = "100"
        Me.SpcHor.Dock = DockStyle.Fill
        Me.SpcHor.Name = "SpcHor"
        Me.SpcHor.Text = "10"
        Me.SpcVer.Dock = DockStyle.Fill
        Me.SpcVer.Name = "SpcVer"
        Me.SpcVer.Text = "10"
        Me.GrdLay.Dock = DockStyle.Fill
        Me.GrdLay.Name = "GrdLay"
        Me.PntSel.AutoSize = True
        Me.PntSel.Name = "PntSel"
        Me.PntSel.Text = "< Pick Corners"
        Me.BtnLyo.Anchor = AnchorStyles.None
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.ColumnCount = 3
        Me.BtnLyo.Controls.Add(Me.Accept, 0, 0)
        Me.BtnLyo.Controls.Add(Me.Cancel, 1, 0)
        Me.BtnLyo.Controls.Add(Me.ShoHlp, 2, 0)
        Me.BtnLyo.Name = "BtnLyo"
        Me.BtnLyo.RowCount = 1
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Text = "Help"
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(320, 200)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New Size(336, 238)
        Me.Name = "DrawGridGen"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Grid Generator"

    End Sub
    Friend WithEvents FrmLyo As TableLayoutPanel
    Friend WithEvents PrmFrm As GroupBox
    Friend WithEvents PrmLyo As TableLayoutPanel
    Friend WithEvents BegHor As TextBox
    Friend WithEvents BegVer As TextBox
    Friend WithEvents EndHor As TextBox
    Friend WithEvents EndVer As TextBox
    Friend WithEvents SpcHor As TextBox
    Friend WithEvents SpcVer As TextBox
    Friend WithEvents GrdLay As ComboBox
    Friend WithEvents PntSel As Button
    Friend WithEvents BtnLyo As TableLayoutPanel
    Friend WithEvents Accept As Button
    Friend WithEvents Cancel As Button
    Friend WithEvents ShoHlp As Button
End Class
