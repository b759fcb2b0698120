<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PolyGradeRep
    Inherits Form

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.FrmLyo = New TableLayoutPanel()
        Me.GrdLst = New ListView()
        Me.BtnLyo = New TableLayoutPanel()
        Me.ObjSel = New Button()
        Me.Cancel = New Button()
        Me.ShoHlp = New Button()
        Me.FrmLyo.ColumnCount = 1
        Me.FrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(Me.GrdLst, 0, 0)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 1)
        Me.FrmLyo.Dock = DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 2
        Me.FrmLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New RowStyle())
        For Each ColNam As String In {"Segment", "Station", "Length", "Begin Elev.", "End Elev.", "Grade %"}
            Me.GrdLst.Columns.Add(ColNam, 80, HorizontalAlignment.Right)
        Next
        Me.GrdLst.Dock = DockStyle.Fill
        Me.GrdLst.FullRowSelect = True
        Me.GrdLst.Name = "GrdLst"
        Me.GrdLst.View = View.Details
        Me.BtnLyo.Anchor = AnchorStyles.None
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.ColumnCount = 3
        Me.BtnLyo.Controls.Add(Me.ObjSel, 0, 0)
        Me.BtnLyo.Controls.Add(Me.Cancel, 1, 0)
        Me.BtnLyo.Controls.Add(Me.ShoHlp, 2, 0)
        Me.BtnLyo.Name = "BtnLyo"
        Me.BtnLyo.RowCount = 1
        Me.ObjSel.AutoSize = True
        Me.ObjSel.Name = "ObjSel"
        Me.ObjSel.Text = "< Select Polyline"
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Text = "Help"
        Me.AcceptButton = Me.ObjSel
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(500, 300)
        Me.Controls.Add(Me.FrmLyo)
        Me.MinimizeBox = False
        Me.Name = "PolyGradeRep"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Polyline Grades"
    End Sub

    Friend WithEvents FrmLyo As TableLayoutPanel
    Friend WithEvents GrdLst As ListView
    Friend WithEvents BtnLyo As TableLayoutPanel
    Friend WithEvents ObjSel As Button
    Friend WithEvents Cancel As Button
    Friend WithEvents ShoHlp As Button
End Class
