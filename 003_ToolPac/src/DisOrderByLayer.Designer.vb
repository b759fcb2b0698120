<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DisOrderByLayer
    Inherits Form

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.OrdLst = New ListBox()
        Me.BtnLyo = New FlowLayoutPanel()
        Me.OrdUpp = New Button()
        Me.OrdDwn = New Button()
        Me.Accept = New Button()
        Me.Cancel = New Button()
        Me.OrdLst.Dock = DockStyle.Fill
        Me.OrdLst.Name = "OrdLst"
        Me.BtnLyo.Controls.Add(Me.OrdUpp)
        Me.BtnLyo.Controls.Add(Me.OrdDwn)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Dock = DockStyle.Right
        Me.BtnLyo.FlowDirection = FlowDirection.TopDown
        Me.BtnLyo.Name = "BtnLyo"
        Me.BtnLyo.Width = 85
        Me.OrdUpp.Name = "OrdUpp"
        Me.OrdUpp.Text = "Up"
        Me.OrdDwn.Name = "OrdDwn"
        Me.OrdDwn.Text = "Down"
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New Size(300, 260)
        Me.Controls.Add(Me.OrdLst)
        Me.Controls.Add(Me.BtnLyo)
        Me.Name = "DisOrderByLayer"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Draw Order by Layer"
    End Sub

    Friend WithEvents OrdLst As ListBox
    Friend WithEvents BtnLyo As FlowLayoutPanel
    Friend WithEvents OrdUpp As Button
    Friend WithEvents OrdDwn As Button
    Friend WithEvents Accept As Button
    Friend WithEvents Cancel As Button
End Class
