<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PolyEditor
    Inherits Form

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.FrmLyo = New TableLayoutPanel()
        Me.VtxGrd = New DataGridView()
        Me.BtnLyo = New TableLayoutPanel()
        Me.ObjSel = New Button()
        Me.PlnCls = New CheckBox()
        Me.Accept = New Button()
        Me.Cancel = New Button()
        Me.ShoHlp = New Button()
        Me.FrmLyo.ColumnCount = 1
        Me.FrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(Me.VtxGrd, 0, 0)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 1)
        Me.FrmLyo.Dock = DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 2
        Me.FrmLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New RowStyle())
        For Each ColNam As String In {"X", "Y", "Z", "Bulge"}
            Me.VtxGrd.Columns.Add("Vtx" & ColNam, ColNam)
        Next
        Me.VtxGrd.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.VtxGrd.Dock = DockStyle.Fill
        Me.VtxGrd.Name = "VtxGrd"
        Me.BtnLyo.Anchor = AnchorStyles.None
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.ColumnCount = 5
        Me.BtnLyo.Controls.Add(Me.ObjSel, 0, 0)
        Me.BtnLyo.Controls.Add(Me.PlnCls, 1, 0)
        Me.BtnLyo.Controls.Add(Me.Accept, 2, 0)
        Me.BtnLyo.Controls.Add(Me.Cancel, 3, 0)
        Me.BtnLyo.Controls.Add(Me.ShoHlp, 4, 0)
        Me.BtnLyo.Name = "BtnLyo"
        Me.BtnLyo.RowCount = 1
        Me.ObjSel.AutoSize = True
        Me.ObjSel.Name = "ObjSel"
        Me.ObjSel.Text = "< Select Polyline"
        Me.PlnCls.Anchor = AnchorStyles.Left
        Me.PlnCls.AutoSize = True
        Me.PlnCls.Name = "PlnCls"
        Me.PlnCls.Text = "Closed"
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Text = "Help"
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(460, 320)
        Me.Controls.Add(Me.FrmLyo)
        Me.MinimizeBox = False
        Me.Name = "PolyEditor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Polyline Editor"
    End Sub

    Friend WithEvents FrmLyo As TableLayoutPanel
    Friend WithEvents VtxGrd As DataGridView
    Friend WithEvents BtnLyo As TableLayoutPanel
    Friend WithEvents ObjSel As Button
    Friend WithEvents PlnCls As CheckBox
    Friend WithEvents Accept As Button
    Friend WithEvents Cancel As Button
    Friend WithEvents ShoHlp As Button
End Class
