<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgAttach
    Inherits Form

    Private Sub InitializeComponent()
        Me.FilLst = New ListBox()
        Me.PrmLyo = New FlowLayoutPanel()
        Me.Label1 = New Label()
        Me.InsPnt = New TextBox()
        Me.Label2 = New Label()
        Me.ImgWid = New TextBox()
        Me.FilAdd = New Button()
        Me.BtnLyo = New FlowLayoutPanel()
        Me.Cancel = New Button()
        Me.Accept = New Button()
        Me.ResMsg = New Label()
        Me.FilLst.Dock = DockStyle.Fill
        Me.FilLst.Name = "FilLst"
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.Controls.Add(Me.Label1)
        Me.PrmLyo.Controls.Add(Me.InsPnt)
        Me.PrmLyo.Controls.Add(Me.Label2)
        Me.PrmLyo.Controls.Add(Me.ImgWid)
        Me.PrmLyo.Controls.Add(Me.FilAdd)
        Me.PrmLyo.Dock = DockStyle.Top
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
        Me.FilAdd.AutoSize = True
        Me.FilAdd.Name = "FilAdd"
        Me.FilAdd.Text = "Add Files..."
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.ResMsg)
        Me.BtnLyo.Dock = DockStyle.Bottom
        Me.BtnLyo.FlowDirection = FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "Attach"
        Me.ResMsg.AutoSize = True
        Me.ResMsg.Name = "ResMsg"
        Me.ResMsg.Padding = New Padding(0, 8, 0, 0)
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(480, 320)
        Me.Controls.Add(Me.FilLst)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "ImgAttach"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Attach Images"
    End Sub

    Friend WithEvents FilLst As ListBox
    Friend WithEvents PrmLyo As FlowLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents InsPnt As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents ImgWid As TextBox
    Friend WithEvents FilAdd As Button
    Friend WithEvents BtnLyo As FlowLayoutPanel
    Friend WithEvents Cancel As Button
    Friend WithEvents Accept As Button
    Friend WithEvents ResMsg As Label
End Class
