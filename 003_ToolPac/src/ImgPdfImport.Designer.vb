<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgPdfImport
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.LblFil = New System.Windows.Forms.Label()
        Me.FilNam = New System.Windows.Forms.TextBox()
        Me.FilSel = New System.Windows.Forms.Button()
        Me.LblPag = New System.Windows.Forms.Label()
        Me.PagNum = New System.Windows.Forms.NumericUpDown()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.PrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        'PrmLyo
        Me.PrmLyo.ColumnCount = 3
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.Controls.Add(Me.LblFil, 0, 0)
        Me.PrmLyo.Controls.Add(Me.FilNam, 1, 0)
        Me.PrmLyo.Controls.Add(Me.FilSel, 2, 0)
        Me.PrmLyo.Controls.Add(Me.LblPag, 0, 1)
        Me.PrmLyo.Controls.Add(Me.PagNum, 1, 1)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 2
        'LblFil
        Me.LblFil.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblFil.AutoSize = True
        Me.LblFil.Name = "LblFil"
        Me.LblFil.Text = "PDF File"
        'FilNam
        Me.FilNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilNam.Name = "FilNam"
        'FilSel
        Me.FilSel.AutoSize = True
        Me.FilSel.Name = "FilSel"
        Me.FilSel.Text = "..."
        'LblPag
        Me.LblPag.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblPag.AutoSize = True
        Me.LblPag.Name = "LblPag"
        Me.LblPag.Text = "Page"
        'PagNum
        Me.PagNum.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.PagNum.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.PagNum.Name = "PagNum"
        Me.PagNum.Value = New Decimal(New Integer() {1, 0, 0, 0})
        'BtnLyo
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        'Cancel
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        'Accept
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "Import"
        'ImgPdfImport
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 100)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImgPdfImport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PDF Image Import"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblFil As System.Windows.Forms.Label
    Friend WithEvents FilNam As System.Windows.Forms.TextBox
    Friend WithEvents FilSel As System.Windows.Forms.Button
    Friend WithEvents LblPag As System.Windows.Forms.Label
    Friend WithEvents PagNum As System.Windows.Forms.NumericUpDown
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
