<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DisFltOsnaps
    Inherits UserControl

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.OsnLst = New CheckedListBox()
        Me.OsnOnn = New CheckBox()
        Me.OsnLst.CheckOnClick = True
        Me.OsnLst.Dock = DockStyle.Fill
        Me.OsnLst.Name = "OsnLst"
        Me.OsnOnn.Dock = DockStyle.Top
        Me.OsnOnn.Name = "OsnOnn"
        Me.OsnOnn.Text = "Object Snap On"
        Me.Controls.Add(Me.OsnLst)
        Me.Controls.Add(Me.OsnOnn)
        Me.Name = "DisFltOsnaps"
        Me.Size = New Size(155, 400)
    End Sub

    Friend WithEvents OsnLst As CheckedListBox
    Friend WithEvents OsnOnn As CheckBox
End Class
