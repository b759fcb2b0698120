<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FldQuickCustom
    Inherits UserControl

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrpLst = New ListBox()
        Me.BtnLyo = New FlowLayoutPanel()
        Me.InsBtn = New Button()
        Me.RefBtn = New Button()
        Me.PrpLst.Dock = DockStyle.Fill
        Me.PrpLst.Name = "PrpLst"
        Me.InsBtn.Name = "InsBtn"
        Me.InsBtn.Text = "Insert"
        Me.RefBtn.Name = "RefBtn"
        Me.RefBtn.Text = "Refresh"
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.InsBtn)
        Me.BtnLyo.Controls.Add(Me.RefBtn)
        Me.BtnLyo.Dock = DockStyle.Bottom
        Me.BtnLyo.Name = "BtnLyo"
        Me.Controls.Add(Me.PrpLst)
        Me.Controls.Add(Me.BtnLyo)
        Me.Name = "FldQuickCustom"
        Me.Size = New Size(150, 200)
    End Sub

    Friend WithEvents PrpLst As ListBox
    Friend WithEvents BtnLyo As FlowLayoutPanel
    Friend WithEvents InsBtn As Button
    Friend WithEvents RefBtn As Button
End Class
