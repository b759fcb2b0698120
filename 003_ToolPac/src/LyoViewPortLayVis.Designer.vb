<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LyoViewPortLayVis
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.VptLst = New System.Windows.Forms.ComboBox()
        Me.LayLst = New System.Windows.Forms.CheckedListBox()
        Me.BtnPnl = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.BtnPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'VptLst
        '
        Me.VptLst.DisplayMember = "Key"
        Me.VptLst.Dock = System.Windows.Forms.DockStyle.Top
        Me.VptLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.VptLst.Name = "VptLst"
        '
        'LayLst
        '
        Me.LayLst.CheckOnClick = True
        Me.LayLst.DisplayMember = "Key"
        Me.LayLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayLst.IntegralHeight = False
        Me.LayLst.Name = "LayLst"
        '
        'BtnPnl
        '
        Me.BtnPnl.AutoSize = True
        Me.BtnPnl.Controls.Add(Me.Cancel)
        Me.BtnPnl.Controls.Add(Me.Accept)
        Me.BtnPnl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnPnl.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnPnl.Name = "BtnPnl"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        '
        'LyoViewPortLayVis
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(250, 320)
        Me.Controls.Add(Me.LayLst)
        Me.Controls.Add(Me.VptLst)
        Me.Controls.Add(Me.BtnPnl)
        Me.MinimizeBox = False
        Me.Name = "LyoViewPortLayVis"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Viewport Layer Visibility"
        Me.BtnPnl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents VptLst As System.Windows.Forms.ComboBox
    Friend WithEvents LayLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents BtnPnl As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
