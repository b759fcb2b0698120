<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LyoManager
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LyoBar = New System.Windows.Forms.ToolStrip()
        Me.LyoAct = New System.Windows.Forms.ToolStripButton()
        Me.LyoAdd = New System.Windows.Forms.ToolStripButton()
        Me.LyoRen = New System.Windows.Forms.ToolStripButton()
        Me.LyoDel = New System.Windows.Forms.ToolStripButton()
        Me.LyoNam = New System.Windows.Forms.TextBox()
        Me.LyoLst = New System.Windows.Forms.ListBox()
        Me.LyoBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'LyoBar
        '
        Me.LyoBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.LyoBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LyoAct, Me.LyoAdd, Me.LyoRen, Me.LyoDel})
        Me.LyoBar.Name = "LyoBar"
        '
        'LyoAct
        '
        Me.LyoAct.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LyoAct.Name = "LyoAct"
        Me.LyoAct.Text = "Activate"
        '
        'LyoAdd
        '
        Me.LyoAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LyoAdd.Name = "LyoAdd"
        Me.LyoAdd.Text = "New"
        '
        'LyoRen
        '
        Me.LyoRen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LyoRen.Name = "LyoRen"
        Me.LyoRen.Text = "Rename"
        '
        'LyoDel
        '
        Me.LyoDel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LyoDel.Name = "LyoDel"
        Me.LyoDel.Text = "Delete"
        '
        'LyoNam
        '
        Me.LyoNam.Dock = System.Windows.Forms.DockStyle.Top
        Me.LyoNam.Name = "LyoNam"
        '
        'LyoLst
        '
        Me.LyoLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LyoLst.IntegralHeight = False
        Me.LyoLst.Name = "LyoLst"
        Me.LyoLst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'LyoManager
        '
        Me.Controls.Add(Me.LyoLst)
        Me.Controls.Add(Me.LyoNam)
        Me.Controls.Add(Me.LyoBar)
        Me.Name = "LyoManager"
        Me.Size = New System.Drawing.Size(175, 280)
        Me.LyoBar.ResumeLayout(False)
        Me.LyoBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LyoBar As System.Windows.Forms.ToolStrip
    Friend WithEvents LyoAct As System.Windows.Forms.ToolStripButton
    Friend WithEvents LyoAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents LyoRen As System.Windows.Forms.ToolStripButton
    Friend WithEvents LyoDel As System.Windows.Forms.ToolStripButton
    Friend WithEvents LyoNam As System.Windows.Forms.TextBox
    Friend WithEvents LyoLst As System.Windows.Forms.ListBox
End Class
