<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AttMultiline
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SelLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.AttSel = New System.Windows.Forms.Button()
        Me.AttTag = New System.Windows.Forms.Label()
        Me.AttTxt = New System.Windows.Forms.TextBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.SelLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'SelLyo
        '
        Me.SelLyo.AutoSize = True
        Me.SelLyo.Controls.Add(Me.AttSel)
        Me.SelLyo.Controls.Add(Me.AttTag)
        Me.SelLyo.Dock = System.Windows.Forms.DockStyle.Top
        Me.SelLyo.Name = "SelLyo"
        '
        'AttSel
        '
        Me.AttSel.Name = "AttSel"
        Me.AttSel.Text = "Select"
        '
        'AttTag
        '
        Me.AttTag.AutoSize = True
        Me.AttTag.Name = "AttTag"
        Me.AttTag.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        '
        'AttTxt
        '
        Me.AttTxt.AcceptsReturn = True
        Me.AttTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AttTxt.Multiline = True
        Me.AttTxt.Name = "AttTxt"
        Me.AttTxt.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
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
        'AttMultiline
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 240)
        Me.Controls.Add(Me.AttTxt)
        Me.Controls.Add(Me.SelLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "AttMultiline"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Multiline Attribute"
        Me.SelLyo.ResumeLayout(False)
        Me.SelLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents SelLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents AttSel As System.Windows.Forms.Button
    Friend WithEvents AttTag As System.Windows.Forms.Label
    Friend WithEvents AttTxt As System.Windows.Forms.TextBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
