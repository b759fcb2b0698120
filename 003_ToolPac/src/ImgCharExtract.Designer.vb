<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgCharExtract
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.OcrTxt = New System.Windows.Forms.TextBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.OcrRun = New System.Windows.Forms.Button()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        'OcrTxt
        Me.OcrTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OcrTxt.Multiline = True
        Me.OcrTxt.Name = "OcrTxt"
        Me.OcrTxt.ScrollBars = System.Windows.Forms.ScrollBars.Both
        'BtnLyo
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.OcrRun)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        'Cancel
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        'Accept
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "Insert"
        'OcrRun
        Me.OcrRun.Name = "OcrRun"
        Me.OcrRun.Text = "Extract"
        'ImgCharExtract
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 240)
        Me.Controls.Add(Me.OcrTxt)
        Me.Controls.Add(Me.BtnLyo)
        Me.Name = "ImgCharExtract"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Image Character Extract"
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents OcrTxt As System.Windows.Forms.TextBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents OcrRun As System.Windows.Forms.Button
End Class
