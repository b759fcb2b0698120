<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DisFltPickList
    Inherits UserControl

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PikBar = New ToolStrip()
        Me.PikAdd = New ToolStripButton()
        Me.PikDel = New ToolStripButton()
        Me.PikTxt = New TextBox()
        Me.PikLst = New ListBox()
        Me.PikBar.GripStyle = ToolStripGripStyle.Hidden
        Me.PikBar.Items.AddRange(New ToolStripItem() {Me.PikAdd, Me.PikDel})
        Me.PikBar.Name = "PikBar"
        Me.PikAdd.DisplayStyle = ToolStripItemDisplayStyle.Text
        Me.PikAdd.Name = "PikAdd"
        Me.PikAdd.Text = "Add"
        Me.PikDel.DisplayStyle = ToolStripItemDisplayStyle.Text
        Me.PikDel.Name = "PikDel"
        Me.PikDel.Text = "Remove"
        Me.PikTxt.Dock = DockStyle.Top
        Me.PikTxt.Name = "PikTxt"
        Me.PikLst.Dock = DockStyle.Fill
        Me.PikLst.Name = "PikLst"
        Me.Controls.Add(Me.PikLst)
        Me.Controls.Add(Me.PikTxt)
        Me.Controls.Add(Me.PikBar)
        Me.Name = "DisFltPickList"
        Me.Size = New Size(100, 175)
    End Sub

    Friend WithEvents PikBar As ToolStrip
    Friend WithEvents PikAdd As ToolStripButton
    Friend WithEvents PikDel As ToolStripButton
    Friend WithEvents PikTxt As TextBox
    Friend WithEvents PikLst As ListBox
End Class
