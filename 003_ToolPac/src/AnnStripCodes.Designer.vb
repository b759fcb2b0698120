<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AnnStripCodes
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.CodLst = New System.Windows.Forms.CheckedListBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'CodLst
        '
        Me.CodLst.CheckOnClick = True
        Me.CodLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CodLst.Items.AddRange(New Object() {"Fonts (\f)", "Colors (\C)", "Height, Width, Tracking, Oblique (\H \W \T \Q)", "Alignment (\A)",
            "Underline, Overline, Strike (\L \O \K)", "Stacking (\S)", "Paragraphs (\P)", "Braces ({ })"})
        Me.CodLst.Name = "CodLst"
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
        'AnnStripCodes
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(320, 220)
        Me.Controls.Add(Me.CodLst)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "AnnStripCodes"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Strip Text Codes"
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents CodLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
