<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgBrowse
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LnkBar = New System.Windows.Forms.ToolStrip()
        Me.LnkRef = New System.Windows.Forms.ToolStripButton()
        Me.LnkPth = New System.Windows.Forms.ToolStripButton()
        Me.LnkLst = New System.Windows.Forms.ListView()
        Me.LnkBar.SuspendLayout()
        Me.SuspendLayout()
        'LnkBar
        Me.LnkBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.LnkBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LnkRef, Me.LnkPth})
        Me.LnkBar.Name = "LnkBar"
        'LnkRef
        Me.LnkRef.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LnkRef.Name = "LnkRef"
        Me.LnkRef.Text = "Refresh"
        Me.LnkRef.ToolTipText = "Read the drawing's images again"
        'LnkPth
        Me.LnkPth.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LnkPth.Name = "LnkPth"
        Me.LnkPth.Text = "Repath"
        Me.LnkPth.ToolTipText = "Point the selected image at another file"
        'LnkLst
        Me.LnkLst.Columns.Add("Name", 80)
        Me.LnkLst.Columns.Add("State", 60)
        Me.LnkLst.Columns.Add("File", 300)
        Me.LnkLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LnkLst.FullRowSelect = True
        Me.LnkLst.HideSelection = False
        Me.LnkLst.MultiSelect = False
        Me.LnkLst.Name = "LnkLst"
        Me.LnkLst.View = System.Windows.Forms.View.Details
        'ImgBrowse
        Me.Controls.Add(Me.LnkLst)
        Me.Controls.Add(Me.LnkBar)
        Me.Name = "ImgBrowse"
        Me.Size = New System.Drawing.Size(300, 300)
        Me.LnkBar.ResumeLayout(False)
        Me.LnkBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LnkBar As System.Windows.Forms.ToolStrip
    Friend WithEvents LnkRef As System.Windows.Forms.ToolStripButton
    Friend WithEvents LnkPth As System.Windows.Forms.ToolStripButton
    Friend WithEvents LnkLst As System.Windows.Forms.ListView
End Class
