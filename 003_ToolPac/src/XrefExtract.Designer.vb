<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class XrefExtract
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.XrfLst = New System.Windows.Forms.CheckedListBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Browse = New System.Windows.Forms.Button()
        Me.FolNam = New System.Windows.Forms.TextBox()
        Me.FolLbl = New System.Windows.Forms.Label()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'XrfLst
        '
        Me.XrfLst.CheckOnClick = True
        Me.XrfLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XrfLst.Name = "XrfLst"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.Browse)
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
        'Browse
        '
        Me.Browse.Name = "Browse"
        Me.Browse.Text = "Folder..."
        '
        'FolNam
        '
        Me.FolNam.Dock = System.Windows.Forms.DockStyle.Top
        Me.FolNam.Name = "FolNam"
        '
        'FolLbl
        '
        Me.FolLbl.AutoSize = True
        Me.FolLbl.Dock = System.Windows.Forms.DockStyle.Top
        Me.FolLbl.Name = "FolLbl"
        Me.FolLbl.Text = "Copy the Checked Drawings to Folder:"
        '
        'XrefExtract
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 280)
        Me.Controls.Add(Me.XrfLst)
        Me.Controls.Add(Me.FolNam)
        Me.Controls.Add(Me.FolLbl)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "XrefExtract"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Extract References"
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents XrfLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Browse As System.Windows.Forms.Button
    Friend WithEvents FolNam As System.Windows.Forms.TextBox
    Friend WithEvents FolLbl As System.Windows.Forms.Label
End Class
