<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgCaptureIns
    Inherits Form

    Private Sub InitializeComponent()
        Me.PrmLyo = New FlowLayoutPanel()
        Me.Label1 = New Label()
        Me.InsPnt = New TextBox()
        Me.Label2 = New Label()
        Me.ImgWid = New TextBox()
        Me.BtnLyo = New FlowLayoutPanel()
        Me.Cancel = New Button()
        Me.Accept = New Button()
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.Controls.Add(Me.Label1)
        Me.PrmLyo.Controls.Add(Me.InsPnt)
        Me.PrmLyo.Controls.Add(Me.Label2)
        Me.PrmLyo.Controls.Add(Me.ImgWid)
        Me.PrmLyo.Dock = DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New Padding(0, 6, 0, 0)
        Me.Label1.Text = "Insertion Point"
        Me.InsPnt.Name = "InsPnt"
        Me.Label2.AutoSize = True
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New Padding(0, 6, 0, 0)
        Me.Label2.Text = "Image Width"
        Me.ImgWid.Name = "ImgWid"
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Dock = DockStyle.Bottom
        Me.BtnLyo.FlowDirection = FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "Capture"
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(420, 80)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "ImgCaptureIns"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Capture Screen Image"
    End Sub

    Friend WithEvents PrmLyo As FlowLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents InsPnt As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents ImgWid As TextBox
    Friend WithEvents BtnLyo As FlowLayoutPanel
    Friend WithEvents Cancel As Button
    Friend WithEvents Accept As Button
End Class
