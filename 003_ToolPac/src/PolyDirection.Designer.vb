<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PolyDirection
    Inherits Form

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.FrmLyo = New TableLayoutPanel()
        Me.DirFrm = New GroupBox()
        Me.DirClk = New RadioButton()
        Me.DirCcw = New RadioButton()
        Me.BtnLyo = New TableLayoutPanel()
        Me.Accept = New Button()
        Me.Cancel = New Button()
        Me.ShoHlp = New Button()
        Me.FrmLyo.ColumnCount = 1
        Me.FrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(Me.DirFrm, 0, 0)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 1)
        Me.FrmLyo.Dock = DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 2
        Me.FrmLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New RowStyle())
        Me.DirFrm.Controls.Add(Me.DirCcw)
        Me.DirFrm.Controls.Add(Me.DirClk)
        Me.DirFrm.Dock = DockStyle.Fill
        Me.DirFrm.Name = "DirFrm"
        Me.DirFrm.Text = "Polyline Direction"
        Me.DirClk.AutoSize = True
        Me.DirClk.Location = New Point(16, 22)
        Me.DirClk.Name = "DirClk"
        Me.DirClk.Text = "Clockwise"
        Me.DirCcw.AutoSize = True
        Me.DirCcw.Location = New Point(16, 46)
        Me.DirCcw.Name = "DirCcw"
        Me.DirCcw.Text = "Counterclockwise"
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
        Me.ClientSize = New Size(270, 130)
        Me.Controls.Add(Me.FrmLyo)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PolyDirection"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Polyline Direction"
    End Sub

    Friend WithEvents FrmLyo As TableLayoutPanel
    Friend WithEvents DirFrm As GroupBox
    Friend WithEvents DirClk As RadioButton
    Friend WithEvents DirCcw As RadioButton
    Friend WithEvents BtnLyo As TableLayoutPanel
    Friend WithEvents Accept As Button
    Friend WithEvents Cancel As Button
    Friend WithEvents ShoHlp As Button
End Class
