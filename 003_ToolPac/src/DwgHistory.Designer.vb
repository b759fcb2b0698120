<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DwgHistory
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.HisBar = New System.Windows.Forms.ToolStrip()
        Me.HisOpn = New System.Windows.Forms.ToolStripButton()
        Me.HisDel = New System.Windows.Forms.ToolStripButton()
        Me.HisClr = New System.Windows.Forms.ToolStripButton()
        Me.HisLst = New System.Windows.Forms.ListBox()
        Me.HisBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'HisBar
        '
        Me.HisBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.HisBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HisOpn, Me.HisDel, Me.HisClr})
        Me.HisBar.Name = "HisBar"
        '
        'HisOpn
        '
        Me.HisOpn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.HisOpn.Name = "HisOpn"
        Me.HisOpn.Text = "Open"
        Me.HisOpn.ToolTipText = "Open the selected drawings"
        '
        'HisDel
        '
        Me.HisDel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.HisDel.Name = "HisDel"
        Me.HisDel.Text = "Remove"
        Me.HisDel.ToolTipText = "Remove the selected drawings from the list"
        '
        'HisClr
        '
        Me.HisClr.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.HisClr.Name = "HisClr"
        Me.HisClr.Text = "Clear"
        Me.HisClr.ToolTipText = "Empty the list"
        '
        'HisLst
        '
        Me.HisLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HisLst.HorizontalScrollbar = True
        Me.HisLst.Name = "HisLst"
        Me.HisLst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'DwgHistory
        '
        Me.Controls.Add(Me.HisLst)
        Me.Controls.Add(Me.HisBar)
        Me.Name = "DwgHistory"
        Me.Size = New System.Drawing.Size(200, 300)
        Me.HisBar.ResumeLayout(False)
        Me.HisBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents HisBar As System.Windows.Forms.ToolStrip
    Friend WithEvents HisOpn As System.Windows.Forms.ToolStripButton
    Friend WithEvents HisDel As System.Windows.Forms.ToolStripButton
    Friend WithEvents HisClr As System.Windows.Forms.ToolStripButton
    Friend WithEvents HisLst As System.Windows.Forms.ListBox
End Class
