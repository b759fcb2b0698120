<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgJoin
    Inherits Form

    Private Sub InitializeComponent()
        Me.FilLst = New ListBox()
        Me.PrmLyo = New FlowLayoutPanel()
        Me.Label1 = New Label()
        Me.JoiDir = New ComboBox()
        Me.Label2 = New Label()
        Me.SavFil = New TextBox()
        Me.SavBrw = New Button()
        Me.FilAdd = New Button()
        Me.BtnLyo = New FlowLayoutPanel()
        Me.Cancel = New Button()
        Me.Accept = New Button()
        Me.ResMsg = New Label()
        Me.FilLst.Dock = DockStyle.Fill
        Me.FilLst.Name = "FilLst"
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.Controls.Add(Me.Label1)
        Me.PrmLyo.Controls.Add(Me.JoiDir)
        Me.PrmLyo.Controls.Add(Me.Label2)
        Me.PrmLyo.Controls.Add(Me.SavFil)
        Me.PrmLyo.Controls.Add(Me.SavBrw)
        Me.PrmLyo.Controls.Add(Me.FilAdd)
        Me.PrmLyo.Dock = DockStyle.Top
        Me.PrmLyo.Name = "PrmLyo"
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New Padding(0, 6, 0, 0)
        Me.Label1.Text = "Direction"
        Me.JoiDir.DropDownStyle = ComboBoxStyle.DropDownList
        Me.JoiDir.Name = "JoiDir"
        Me.Label2.AutoSize = True
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New Padding(0, 6, 0, 0)
        Me.Label2.Text = "Output File"
        Me.SavFil.Name = "SavFil"
        Me.SavFil.Width = 200
        Me.SavBrw.AutoSize = True
        Me.SavBrw.Name = "SavBrw"
        Me.SavBrw.Text = "..."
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
        Me.Accept.Text = "Join"
        Me.ResMsg.AutoSize = True
        Me.ResMsg.Name = "ResMsg"
        Me.ResMsg.Padding = New Padding(0, 8, 0, 0)
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(480, 320)
        Me.Controls.Add(Me.FilLst)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "ImgJoin"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Join Images"
    End Sub

    Friend WithEvents FilLst As ListBox
    Friend WithEvents PrmLyo As FlowLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents JoiDir As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents SavFil As TextBox
    Friend WithEvents SavBrw As Button
    Friend WithEvents FilAdd As Button
    Friend WithEvents BtnLyo As FlowLayoutPanel
    Friend WithEvents Cancel As Button
    Friend WithEvents Accept As Button
    Friend WithEvents ResMsg As Label
End Class
