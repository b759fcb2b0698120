<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DisVueSetLayout
    Inherits Form

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LstLyo = New TableLayoutPanel()
        Me.LyoLst = New ListBox()
        Me.VueLst = New ListBox()
        Me.BtnLyo = New FlowLayoutPanel()
        Me.Accept = New Button()
        Me.Cancel = New Button()
        Me.LstLyo.ColumnCount = 2
        Me.LstLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        Me.LstLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        Me.LstLyo.Controls.Add(New Label With {.Text = "Layout", .AutoSize = True}, 0, 0)
        Me.LstLyo.Controls.Add(New Label With {.Text = "Named View", .AutoSize = True}, 1, 0)
        Me.LstLyo.Controls.Add(Me.LyoLst, 0, 1)
        Me.LstLyo.Controls.Add(Me.VueLst, 1, 1)
        Me.LstLyo.Dock = DockStyle.Fill
        Me.LstLyo.Name = "LstLyo"
        Me.LstLyo.RowCount = 2
        Me.LstLyo.RowStyles.Add(New RowStyle())
        Me.LstLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.LyoLst.Dock = DockStyle.Fill
        Me.LyoLst.Name = "LyoLst"
        Me.VueLst.Dock = DockStyle.Fill
        Me.VueLst.Name = "VueLst"
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Dock = DockStyle.Bottom
        Me.BtnLyo.Name = "BtnLyo"
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(320, 240)
        Me.Controls.Add(Me.LstLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.Name = "DisVueSetLayout"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac View and Layout"
    End Sub

    Friend WithEvents LstLyo As TableLayoutPanel
    Friend WithEvents LyoLst As ListBox
    Friend WithEvents VueLst As ListBox
    Friend WithEvents BtnLyo As FlowLayoutPanel
    Friend WithEvents Accept As Button
    Friend WithEvents Cancel As Button
End Class
