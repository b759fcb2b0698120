<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AppIdRename
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.AppLst = New System.Windows.Forms.ListBox()
        Me.NewNam = New System.Windows.Forms.TextBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'AppLst
        '
        Me.AppLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AppLst.Name = "AppLst"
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
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        '
        'AppIdRename
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 320)
        Me.Controls.Add(Me.AppLst)
        Me.Controls.Add(Me.NewNam)
        Me.Controls.Add(Me.BtnLyo)
        Me.Name = "AppIdRename"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Rename Application Id"
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents AppLst As System.Windows.Forms.ListBox
    Friend WithEvents NewNam As System.Windows.Forms.TextBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
