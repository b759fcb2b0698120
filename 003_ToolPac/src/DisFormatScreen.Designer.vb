<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DisFormatScreen
    Inherits Form

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.FmtLst = New ListBox()
        Me.PrmLyo = New FlowLayoutPanel()
        Me.FmtLan = New CheckBox()
        Me.FmtScl = New TextBox()
        Me.Accept = New Button()
        Me.Cancel = New Button()
        Me.FmtLst.Dock = DockStyle.Fill
        Me.FmtLst.Name = "FmtLst"
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.Controls.Add(Me.FmtLan)
        Me.PrmLyo.Controls.Add(New Label With {.Text = "Scale", .AutoSize = True, .Margin = New Padding(3, 6, 0, 0)})
        Me.PrmLyo.Controls.Add(Me.FmtScl)
        Me.PrmLyo.Controls.Add(Me.Accept)
        Me.PrmLyo.Controls.Add(Me.Cancel)
        Me.PrmLyo.Dock = DockStyle.Bottom
        Me.PrmLyo.Name = "PrmLyo"
        Me.FmtLan.AutoSize = True
        Me.FmtLan.Name = "FmtLan"
        Me.FmtLan.Text = "Landscape"
        Me.FmtScl.Name = "FmtScl"
        Me.FmtScl.Width = 50
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(330, 220)
        Me.Controls.Add(Me.FmtLst)
        Me.Controls.Add(Me.PrmLyo)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DisFormatScreen"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Format Screen"
    End Sub

    Friend WithEvents FmtLst As ListBox
    Friend WithEvents PrmLyo As FlowLayoutPanel
    Friend WithEvents FmtLan As CheckBox
    Friend WithEvents FmtScl As TextBox
    Friend WithEvents Accept As Button
    Friend WithEvents Cancel As Button
End Class
