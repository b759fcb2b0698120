<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LyoUnderlay
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PdfFil = New System.Windows.Forms.TextBox()
        Me.PdfBrw = New System.Windows.Forms.Button()
        Me.PagLst = New System.Windows.Forms.CheckedListBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.PdfFil.Location = New System.Drawing.Point(8, 10)
        Me.PdfFil.Name = "PdfFil"
        Me.PdfFil.Size = New System.Drawing.Size(250, 20)
        Me.PdfBrw.Location = New System.Drawing.Point(264, 8)
        Me.PdfBrw.Name = "PdfBrw"
        Me.PdfBrw.Size = New System.Drawing.Size(48, 24)
        Me.PdfBrw.Text = "..."
        Me.PagLst.CheckOnClick = True
        Me.PagLst.Location = New System.Drawing.Point(8, 38)
        Me.PagLst.Name = "PagLst"
        Me.PagLst.Size = New System.Drawing.Size(304, 154)
        Me.Accept.Location = New System.Drawing.Point(76, 200)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 26)
        Me.Accept.Text = "OK"
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(168, 200)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 26)
        Me.Cancel.Text = "Cancel"
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(320, 234)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.PdfFil, Me.PdfBrw, Me.PagLst, Me.Accept, Me.Cancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LyoUnderlay"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Layouts from Underlay"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PdfFil As TextBox
    Friend WithEvents PdfBrw As Button
    Friend WithEvents PagLst As CheckedListBox
    Friend WithEvents Accept As Button
    Friend WithEvents Cancel As Button
End Class
