<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PolyVtxEditDia
    Inherits Form

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.FrmLyo = New TableLayoutPanel()
        Me.VtxNor = New TextBox()
        Me.VtxEas = New TextBox()
        Me.VtxElv = New TextBox()
        Me.Accept = New Button()
        Me.Cancel = New Button()
        Me.FrmLyo.ColumnCount = 2
        Me.FrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80.0!))
        Me.FrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(New Label With {.Text = "Northing:", .Anchor = AnchorStyles.Right, .AutoSize = True}, 0, 0)
        Me.FrmLyo.Controls.Add(Me.VtxNor, 1, 0)
        Me.FrmLyo.Controls.Add(New Label With {.Text = "Easting:", .Anchor = AnchorStyles.Right, .AutoSize = True}, 0, 1)
        Me.FrmLyo.Controls.Add(Me.VtxEas, 1, 1)
        Me.FrmLyo.Controls.Add(New Label With {.Text = "Elevation:", .Anchor = AnchorStyles.Right, .AutoSize = True}, 0, 2)
        Me.FrmLyo.Controls.Add(Me.VtxElv, 1, 2)
        Me.FrmLyo.Controls.Add(Me.Accept, 0, 3)
        Me.FrmLyo.Controls.Add(Me.Cancel, 1, 3)
        Me.FrmLyo.Dock = DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 4
        Me.VtxNor.Dock = DockStyle.Fill
        Me.VtxNor.Name = "VtxNor"
        Me.VtxEas.Dock = DockStyle.Fill
        Me.VtxEas.Name = "VtxEas"
        Me.VtxElv.Dock = DockStyle.Fill
        Me.VtxElv.Name = "VtxElv"
        Me.Accept.DialogResult = DialogResult.OK
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Cancel.Anchor = AnchorStyles.Right
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(260, 120)
        Me.Controls.Add(Me.FrmLyo)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PolyVtxEditDia"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Vertex Edit"
    End Sub

    Friend WithEvents FrmLyo As TableLayoutPanel
    Friend WithEvents VtxNor As TextBox
    Friend WithEvents VtxEas As TextBox
    Friend WithEvents VtxElv As TextBox
    Friend WithEvents Accept As Button
    Friend WithEvents Cancel As Button
End Class
