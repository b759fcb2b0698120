<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LyoBatchProc
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DwgLst = New ToolPac.CtlDwgProc()
        Me.OldLbl = New System.Windows.Forms.Label()
        Me.OldNam = New System.Windows.Forms.TextBox()
        Me.NewLbl = New System.Windows.Forms.Label()
        Me.NewNam = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.DwgLst.Location = New System.Drawing.Point(6, 6)
        Me.DwgLst.Name = "DwgLst"
        Me.DwgLst.Size = New System.Drawing.Size(497, 206)
        Me.OldLbl.AutoSize = True
        Me.OldLbl.Location = New System.Drawing.Point(6, 223)
        Me.OldLbl.Text = "Layout:"
        Me.OldNam.Location = New System.Drawing.Point(70, 220)
        Me.OldNam.Name = "OldNam"
        Me.OldNam.Size = New System.Drawing.Size(150, 20)
        Me.NewLbl.AutoSize = True
        Me.NewLbl.Location = New System.Drawing.Point(250, 223)
        Me.NewLbl.Text = "New Name:"
        Me.NewNam.Location = New System.Drawing.Point(330, 220)
        Me.NewNam.Name = "NewNam"
        Me.NewNam.Size = New System.Drawing.Size(150, 20)
        Me.Accept.Location = New System.Drawing.Point(170, 252)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 26)
        Me.Accept.Text = "OK"
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(260, 252)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 26)
        Me.Cancel.Text = "Cancel"
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(509, 286)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.DwgLst, Me.OldLbl, Me.OldNam, Me.NewLbl, Me.NewNam, Me.Accept, Me.Cancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LyoBatchProc"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Layout Batch"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents DwgLst As CtlDwgProc
    Friend WithEvents OldLbl As Label
    Friend WithEvents OldNam As TextBox
    Friend WithEvents NewLbl As Label
    Friend WithEvents NewNam As TextBox
    Friend WithEvents Accept As Button
    Friend WithEvents Cancel As Button
End Class
