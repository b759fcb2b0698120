<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ObjUnErase
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.UneLst = New System.Windows.Forms.CheckedListBox()
        Me.UneBar = New System.Windows.Forms.FlowLayoutPanel()
        Me.UneCan = New System.Windows.Forms.Button()
        Me.UneOk = New System.Windows.Forms.Button()
        Me.UneAll = New System.Windows.Forms.Button()
        Me.UneBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'UneLst
        '
        Me.UneLst.CheckOnClick = True
        Me.UneLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UneLst.Name = "UneLst"
        '
        'UneBar
        '
        Me.UneBar.AutoSize = True
        Me.UneBar.Controls.AddRange(New System.Windows.Forms.Control() {Me.UneCan, Me.UneOk, Me.UneAll})
        Me.UneBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.UneBar.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.UneBar.Name = "UneBar"
        '
        'UneCan
        '
        Me.UneCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.UneCan.Name = "UneCan"
        Me.UneCan.Text = "Cancel"
        '
        'UneOk
        '
        Me.UneOk.Name = "UneOk"
        Me.UneOk.Text = "Restore"
        '
        'UneAll
        '
        Me.UneAll.Name = "UneAll"
        Me.UneAll.Text = "All"
        '
        'ObjUnErase
        '
        Me.AcceptButton = Me.UneOk
        Me.CancelButton = Me.UneCan
        Me.ClientSize = New System.Drawing.Size(320, 300)
        Me.Controls.Add(Me.UneLst)
        Me.Controls.Add(Me.UneBar)
        Me.MinimizeBox = False
        Me.Name = "ObjUnErase"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Restore Erased Objects"
        Me.UneBar.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents UneLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents UneBar As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents UneCan As System.Windows.Forms.Button
    Friend WithEvents UneOk As System.Windows.Forms.Button
    Friend WithEvents UneAll As System.Windows.Forms.Button
End Class
