<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class BlkSumReport
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SumGrd = New System.Windows.Forms.DataGridView()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RepFil = New System.Windows.Forms.TextBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        CType(Me.SumGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'SumGrd
        '
        Me.SumGrd.AllowUserToAddRows = False
        Me.SumGrd.AllowUserToDeleteRows = False
        Me.SumGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SumGrd.ColumnCount = 3
        Me.SumGrd.Columns(0).HeaderText = "Block"
        Me.SumGrd.Columns(1).HeaderText = "Inserts"
        Me.SumGrd.Columns(2).HeaderText = "Attributes"
        Me.SumGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SumGrd.Name = "SumGrd"
        Me.SumGrd.ReadOnly = True
        Me.SumGrd.RowHeadersVisible = False
        '
        'PrmLyo
        '
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.ColumnCount = 2
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.Controls.Add(Me.Label1, 0, 0)
        Me.PrmLyo.Controls.Add(Me.RepFil, 1, 0)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 1
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Report File"
        '
        'RepFil
        '
        Me.RepFil.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RepFil.Name = "RepFil"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "Save"
        '
        'BlkSumReport
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(400, 320)
        Me.Controls.Add(Me.SumGrd)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "BlkSumReport"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Block Summary"
        CType(Me.SumGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents SumGrd As System.Windows.Forms.DataGridView
    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RepFil As System.Windows.Forms.TextBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
