<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgCatalog
    Inherits Form

    Private Sub InitializeComponent()
        Me.Label3 = New Label()
        Me.ColNum = New TextBox()
        Me.PrmLyo = New FlowLayoutPanel()
        Me.Label1 = New Label()
        Me.SrcDir = New TextBox()
        Me.Label2 = New Label()
        Me.CelWid = New TextBox()
        Me.SrcBrw = New Button()
        Me.BtnLyo = New FlowLayoutPanel()
        Me.Cancel = New Button()
        Me.Accept = New Button()
        Me.ResMsg = New Label()
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.Controls.Add(Me.Label1)
        Me.PrmLyo.Controls.Add(Me.SrcDir)
        Me.PrmLyo.Controls.Add(Me.SrcBrw)
        Me.PrmLyo.SetFlowBreak(Me.SrcBrw, True)
        Me.PrmLyo.Controls.Add(Me.Label2)
        Me.PrmLyo.Controls.Add(Me.CelWid)
        Me.PrmLyo.Controls.Add(Me.Label3)
        Me.PrmLyo.Controls.Add(Me.ColNum)
        Me.PrmLyo.Dock = DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New Padding(0, 6, 0, 0)
        Me.Label1.Text = "Image Folder"
        Me.SrcDir.Name = "SrcDir"
        Me.SrcDir.Width = 300
        Me.Label2.AutoSize = True
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New Padding(0, 6, 0, 0)
        Me.Label2.Text = "Cell Width"
        Me.CelWid.Name = "CelWid"
        Me.Label3.AutoSize = True
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New Padding(0, 6, 0, 0)
        Me.Label3.Text = "Columns"
        Me.ColNum.Name = "ColNum"
        Me.SrcBrw.AutoSize = True
        Me.SrcBrw.Name = "SrcBrw"
        Me.SrcBrw.Text = "..."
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
        Me.Accept.Text = "Generate"
        Me.ResMsg.AutoSize = True
        Me.ResMsg.Name = "ResMsg"
        Me.ResMsg.Padding = New Padding(0, 8, 0, 0)
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(480, 110)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "ImgCatalog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Image Catalog"
    End Sub

    Friend WithEvents PrmLyo As FlowLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents SrcDir As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CelWid As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents ColNum As TextBox
    Friend WithEvents SrcBrw As Button
    Friend WithEvents BtnLyo As FlowLayoutPanel
    Friend WithEvents Cancel As Button
    Friend WithEvents Accept As Button
    Friend WithEvents ResMsg As Label
End Class
