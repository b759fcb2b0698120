<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgVecSng
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.LblThr = New System.Windows.Forms.Label()
        Me.ThrNum = New System.Windows.Forms.NumericUpDown()
        Me.LblLay = New System.Windows.Forms.Label()
        Me.LayNam = New System.Windows.Forms.TextBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.PrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        'PrmLyo
        Me.PrmLyo.ColumnCount = 2
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.Controls.Add(Me.LblThr, 0, 0)
        Me.PrmLyo.Controls.Add(Me.ThrNum, 1, 0)
        Me.PrmLyo.Controls.Add(Me.LblLay, 0, 1)
        Me.PrmLyo.Controls.Add(Me.LayNam, 1, 1)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 2
        'LblThr
        Me.LblThr.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblThr.AutoSize = True
        Me.LblThr.Name = "LblThr"
        Me.LblThr.Text = "Darker Than"
        'ThrNum
        Me.ThrNum.Maximum = New Decimal(New Integer() {256, 0, 0, 0})
        Me.ThrNum.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ThrNum.Name = "ThrNum"
        'LblLay
        Me.LblLay.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblLay.AutoSize = True
        Me.LblLay.Name = "LblLay"
        Me.LblLay.Text = "Layer"
        'LayNam
        Me.LayNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayNam.Name = "LayNam"
        'BtnLyo
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        'Cancel
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        'Accept
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        'ImgVecSng
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(260, 100)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImgVecSng"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Trace Image"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblThr As System.Windows.Forms.Label
    Friend WithEvents ThrNum As System.Windows.Forms.NumericUpDown
    Friend WithEvents LblLay As System.Windows.Forms.Label
    Friend WithEvents LayNam As System.Windows.Forms.TextBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
