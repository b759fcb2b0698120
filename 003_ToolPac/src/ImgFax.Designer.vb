<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgFax
    Inherits Form

    Private Sub InitializeComponent()
        Me.Label3 = New Label()
        Me.SrcFil = New TextBox()
        Me.SrcBrw = New Button()
        Me.Label4 = New Label()
        Me.PagNum = New ComboBox()
        Me.PrmLyo = New FlowLayoutPanel()
        Me.Label1 = New Label()
        Me.InsPnt = New TextBox()
        Me.Label2 = New Label()
        Me.ImgWid = New TextBox()
        Me.BtnLyo = New FlowLayoutPanel()
        Me.Cancel = New Button()
        Me.Accept = New Button()
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.Controls.Add(Me.Label3)
        Me.PrmLyo.Controls.Add(Me.SrcFil)
        Me.PrmLyo.Controls.Add(Me.SrcBrw)
        Me.PrmLyo.Controls.Add(Me.Label4)
        Me.PrmLyo.Controls.Add(Me.PagNum)
        Me.PrmLyo.SetFlowBreak(Me.PagNum, True)
        Me.PrmLyo.Controls.Add(Me.Label1)
        Me.PrmLyo.Controls.Add(Me.InsPnt)
        Me.PrmLyo.Controls.Add(Me.Label2)
        Me.PrmLyo.Controls.Add(Me.ImgWid)
        Me.PrmLyo.Dock = DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.Label3.AutoSize = True
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New Padding(0, 6, 0, 0)
        Me.Label3.Text = "Fax File"
        Me.SrcFil.Name = "SrcFil"
        Me.SrcFil.Width = 200
        Me.SrcBrw.AutoSize = True
        Me.SrcBrw.Name = "SrcBrw"
        Me.SrcBrw.Text = "..."
        Me.Label4.AutoSize = True
        Me.Label4.Name = "Label4"
        Me.Label4.Padding = New Padding(0, 6, 0, 0)
        Me.Label4.Text = "Page"
        Me.PagNum.DropDownStyle = ComboBoxStyle.DropDownList
        Me.PagNum.Name = "PagNum"
        Me.PagNum.Width = 50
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
        Me.Accept.Text = "Insert"
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(420, 110)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "ImgFax"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Insert Fax"
    End Sub

    Friend WithEvents Label3 As Label
    Friend WithEvents SrcFil As TextBox
    Friend WithEvents SrcBrw As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents PagNum As ComboBox
    Friend WithEvents PrmLyo As FlowLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents InsPnt As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents ImgWid As TextBox
    Friend WithEvents BtnLyo As FlowLayoutPanel
    Friend WithEvents Cancel As Button
    Friend WithEvents Accept As Button
End Class
