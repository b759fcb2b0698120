<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LtypeManager
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LtpLst = New System.Windows.Forms.ListBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.LtpDel = New System.Windows.Forms.Button()
        Me.LtpCur = New System.Windows.Forms.Button()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'LtpLst
        '
        Me.LtpLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LtpLst.Name = "LtpLst"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.LtpDel)
        Me.BtnLyo.Controls.Add(Me.LtpCur)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        '
        'LtpDel
        '
        Me.LtpDel.Name = "LtpDel"
        Me.LtpDel.Text = "Delete"
        '
        'LtpCur
        '
        Me.LtpCur.Name = "LtpCur"
        Me.LtpCur.Text = "Current"
        '
        'LtypeManager
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 320)
        Me.Controls.Add(Me.LtpLst)
        Me.Controls.Add(Me.BtnLyo)
        Me.Name = "LtypeManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Linetype Manager"
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LtpLst As System.Windows.Forms.ListBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents LtpDel As System.Windows.Forms.Button
    Friend WithEvents LtpCur As System.Windows.Forms.Button
End Class
