<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class BlkDefManager
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DefLst = New System.Windows.Forms.ListBox()
        Me.NewNam = New System.Windows.Forms.TextBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.DefDel = New System.Windows.Forms.Button()
        Me.DefRen = New System.Windows.Forms.Button()
        Me.DefMsg = New System.Windows.Forms.Label()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'DefLst
        '
        Me.DefLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DefLst.Name = "DefLst"
        '
        'NewNam
        '
        Me.NewNam.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.NewNam.Name = "NewNam"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.DefDel)
        Me.BtnLyo.Controls.Add(Me.DefRen)
        Me.BtnLyo.Controls.Add(Me.DefMsg)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        Me.DefDel.Name = "DefDel"
        Me.DefDel.Text = "Delete"
        Me.DefRen.Name = "DefRen"
        Me.DefRen.Text = "Rename"
        Me.DefMsg.AutoSize = True
        Me.DefMsg.Name = "DefMsg"
        Me.DefMsg.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        '
        'BlkDefManager
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 320)
        Me.Controls.Add(Me.DefLst)
        Me.Controls.Add(Me.NewNam)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "BlkDefManager"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Block Definitions"
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents DefLst As System.Windows.Forms.ListBox
    Friend WithEvents NewNam As System.Windows.Forms.TextBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents DefDel As System.Windows.Forms.Button
    Friend WithEvents DefRen As System.Windows.Forms.Button
    Friend WithEvents DefMsg As System.Windows.Forms.Label
End Class
