<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PolyEditElev
    Inherits Form

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.FrmLyo = New TableLayoutPanel()
        Me.ElvVal = New TextBox()
        Me.ElvSet = New RadioButton()
        Me.ElvAdd = New RadioButton()
        Me.BtnLyo = New TableLayoutPanel()
        Me.Accept = New Button()
        Me.Cancel = New Button()
        Me.ShoHlp = New Button()
        Me.FrmLyo.ColumnCount = 2
        Me.FrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80.0!))
        Me.FrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(New Label With {.Text = "Elevation:", .Anchor = AnchorStyles.Right, .AutoSize = True}, 0, 0)
        Me.FrmLyo.Controls.Add(Me.ElvVal, 1, 0)
        Me.FrmLyo.Controls.Add(Me.ElvSet, 1, 1)
        Me.FrmLyo.Controls.Add(Me.ElvAdd, 1, 2)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 3)
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 2)
        Me.FrmLyo.Dock = DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 4
        Me.ElvVal.Dock = DockStyle.Fill
        Me.ElvVal.Name = "ElvVal"
        Me.ElvSet.AutoSize = True
        Me.ElvSet.Name = "ElvSet"
        Me.ElvSet.Text = "Set Every Vertex to the Elevation"
        Me.ElvAdd.AutoSize = True
        Me.ElvAdd.Name = "ElvAdd"
        Me.ElvAdd.Text = "Raise Every Vertex by the Elevation"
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
        Me.ClientSize = New Size(320, 130)
        Me.Controls.Add(Me.FrmLyo)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PolyEditElev"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Polyline Elevation"
    End Sub

    Friend WithEvents FrmLyo As TableLayoutPanel
    Friend WithEvents ElvVal As TextBox
    Friend WithEvents ElvSet As RadioButton
    Friend WithEvents ElvAdd As RadioButton
    Friend WithEvents BtnLyo As TableLayoutPanel
    Friend WithEvents Accept As Button
    Friend WithEvents Cancel As Button
    Friend WithEvents ShoHlp As Button
End Class
