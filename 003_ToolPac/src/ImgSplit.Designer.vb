<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgSplit
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.LblCol = New System.Windows.Forms.Label()
        Me.ColNum = New System.Windows.Forms.NumericUpDown()
        Me.LblRow = New System.Windows.Forms.Label()
        Me.RowNum = New System.Windows.Forms.NumericUpDown()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.PrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        'PrmLyo
        Me.PrmLyo.ColumnCount = 2
        Me.PrmLyo.Controls.Add(Me.LblCol, 0, 0)
        Me.PrmLyo.Controls.Add(Me.ColNum, 1, 0)
        Me.PrmLyo.Controls.Add(Me.LblRow, 0, 1)
        Me.PrmLyo.Controls.Add(Me.RowNum, 1, 1)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 2
        'LblCol
        Me.LblCol.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblCol.AutoSize = True
        Me.LblCol.Name = "LblCol"
        Me.LblCol.Text = "Columns"
        'ColNum
        Me.ColNum.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ColNum.Name = "ColNum"
        'LblRow
        Me.LblRow.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblRow.AutoSize = True
        Me.LblRow.Name = "LblRow"
        Me.LblRow.Text = "Rows"
        'RowNum
        Me.RowNum.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.RowNum.Name = "RowNum"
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
        Me.Accept.Text = "OK"
        'ImgSplit
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(240, 100)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImgSplit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Split Images"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblCol As System.Windows.Forms.Label
    Friend WithEvents ColNum As System.Windows.Forms.NumericUpDown
    Friend WithEvents LblRow As System.Windows.Forms.Label
    Friend WithEvents RowNum As System.Windows.Forms.NumericUpDown
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
