<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AttOrder
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.BlkLst = New System.Windows.Forms.ComboBox()
        Me.TagLst = New System.Windows.Forms.ListBox()
        Me.MovLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.TagUp = New System.Windows.Forms.Button()
        Me.TagDwn = New System.Windows.Forms.Button()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.MovLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'BlkLst
        '
        Me.BlkLst.Dock = System.Windows.Forms.DockStyle.Top
        Me.BlkLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BlkLst.Name = "BlkLst"
        '
        'TagLst
        '
        Me.TagLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TagLst.Name = "TagLst"
        '
        'MovLyo
        '
        Me.MovLyo.AutoSize = True
        Me.MovLyo.Controls.Add(Me.TagUp)
        Me.MovLyo.Controls.Add(Me.TagDwn)
        Me.MovLyo.Dock = System.Windows.Forms.DockStyle.Right
        Me.MovLyo.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.MovLyo.Name = "MovLyo"
        '
        'TagUp
        '
        Me.TagUp.Name = "TagUp"
        Me.TagUp.Text = "Up"
        '
        'TagDwn
        '
        Me.TagDwn.Name = "TagDwn"
        Me.TagDwn.Text = "Down"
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
        'AttOrder
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 320)
        Me.Controls.Add(Me.TagLst)
        Me.Controls.Add(Me.MovLyo)
        Me.Controls.Add(Me.BlkLst)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "AttOrder"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Attribute Order"
        Me.MovLyo.ResumeLayout(False)
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents BlkLst As System.Windows.Forms.ComboBox
    Friend WithEvents TagLst As System.Windows.Forms.ListBox
    Friend WithEvents MovLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TagUp As System.Windows.Forms.Button
    Friend WithEvents TagDwn As System.Windows.Forms.Button
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
