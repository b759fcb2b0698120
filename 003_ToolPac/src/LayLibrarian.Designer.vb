<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LayLibrarian
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LibLst = New System.Windows.Forms.CheckedListBox()
        Me.BtnPnl = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.LibImp = New System.Windows.Forms.Button()
        Me.LibExp = New System.Windows.Forms.Button()
        Me.LibOpn = New System.Windows.Forms.Button()
        Me.BtnPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'LibLst
        '
        Me.LibLst.CheckOnClick = True
        Me.LibLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LibLst.IntegralHeight = False
        Me.LibLst.Name = "LibLst"
        '
        'BtnPnl
        '
        Me.BtnPnl.AutoSize = True
        Me.BtnPnl.Controls.Add(Me.Cancel)
        Me.BtnPnl.Controls.Add(Me.LibImp)
        Me.BtnPnl.Controls.Add(Me.LibExp)
        Me.BtnPnl.Controls.Add(Me.LibOpn)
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
        'LibImp
        '
        Me.LibImp.Name = "LibImp"
        Me.LibImp.Text = "Import"
        '
        'LibExp
        '
        Me.LibExp.Name = "LibExp"
        Me.LibExp.Text = "Export..."
        '
        'LibOpn
        '
        Me.LibOpn.Name = "LibOpn"
        Me.LibOpn.Text = "Open..."
        '
        'LayLibrarian
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(340, 300)
        Me.Controls.Add(Me.LibLst)
        Me.Controls.Add(Me.BtnPnl)
        Me.MinimizeBox = False
        Me.Name = "LayLibrarian"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Layer Librarian"
        Me.BtnPnl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LibLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents BtnPnl As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents LibImp As System.Windows.Forms.Button
    Friend WithEvents LibExp As System.Windows.Forms.Button
    Friend WithEvents LibOpn As System.Windows.Forms.Button
End Class
