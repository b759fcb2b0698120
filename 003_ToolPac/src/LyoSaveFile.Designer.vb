<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LyoSaveFile
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LyoLst = New System.Windows.Forms.CheckedListBox()
        Me.LyoDir = New System.Windows.Forms.TextBox()
        Me.BtnPnl = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.DirBrw = New System.Windows.Forms.Button()
        Me.BtnPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'LyoLst
        '
        Me.LyoLst.CheckOnClick = True
        Me.LyoLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LyoLst.IntegralHeight = False
        Me.LyoLst.Name = "LyoLst"
        '
        'LyoDir
        '
        Me.LyoDir.Dock = System.Windows.Forms.DockStyle.Top
        Me.LyoDir.Name = "LyoDir"
        '
        'BtnPnl
        '
        Me.BtnPnl.AutoSize = True
        Me.BtnPnl.Controls.Add(Me.Cancel)
        Me.BtnPnl.Controls.Add(Me.Accept)
        Me.BtnPnl.Controls.Add(Me.DirBrw)
        Me.BtnPnl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnPnl.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnPnl.Name = "BtnPnl"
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
        'DirBrw
        '
        Me.DirBrw.Name = "DirBrw"
        Me.DirBrw.Text = "Browse..."
        '
        'LyoSaveFile
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 280)
        Me.Controls.Add(Me.LyoLst)
        Me.Controls.Add(Me.LyoDir)
        Me.Controls.Add(Me.BtnPnl)
        Me.MinimizeBox = False
        Me.Name = "LyoSaveFile"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Save Layouts to Files"
        Me.BtnPnl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LyoLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents LyoDir As System.Windows.Forms.TextBox
    Friend WithEvents BtnPnl As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents DirBrw As System.Windows.Forms.Button
End Class
