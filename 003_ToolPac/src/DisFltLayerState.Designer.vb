<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DisFltLayerState
    Inherits UserControl

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.StaLst = New ComboBox()
        Me.StaLst.Dock = DockStyle.Top
        Me.StaLst.DropDownStyle = ComboBoxStyle.DropDownList
        Me.StaLst.Name = "StaLst"
        Me.Controls.Add(Me.StaLst)
        Me.Name = "DisFltLayerState"
        Me.Size = New Size(150, 25)
    End Sub

    Friend WithEvents StaLst As ComboBox
End Class
