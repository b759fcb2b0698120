<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class BlkLegend
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.BlkLst = New System.Windows.Forms.CheckedListBox()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.LblSpc = New System.Windows.Forms.Label()
        Me.RowSpc = New System.Windows.Forms.TextBox()
        Me.LblHgt = New System.Windows.Forms.Label()
        Me.TxtHgt = New System.Windows.Forms.TextBox()
        Me.BlkCnt = New System.Windows.Forms.CheckBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.PrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'BlkLst
        '
        Me.BlkLst.CheckOnClick = True
        Me.BlkLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlkLst.Name = "BlkLst"
        '
        'PrmLyo
        '
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.ColumnCount = 2
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.Controls.Add(Me.LblSpc, 0, 0)
        Me.PrmLyo.Controls.Add(Me.RowSpc, 1, 0)
        Me.PrmLyo.Controls.Add(Me.LblHgt, 0, 1)
        Me.PrmLyo.Controls.Add(Me.TxtHgt, 1, 1)
        Me.PrmLyo.Controls.Add(Me.BlkCnt, 1, 2)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 3
        '
        'LblSpc
        '
        Me.LblSpc.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblSpc.AutoSize = True
        Me.LblSpc.Name = "LblSpc"
        Me.LblSpc.Text = "Row Spacing:"
        '
        'RowSpc
        '
        Me.RowSpc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RowSpc.Name = "RowSpc"
        '
        'LblHgt
        '
        Me.LblHgt.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblHgt.AutoSize = True
        Me.LblHgt.Name = "LblHgt"
        Me.LblHgt.Text = "Text Height:"
        '
        'TxtHgt
        '
        Me.TxtHgt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtHgt.Name = "TxtHgt"
        '
        'BlkCnt
        '
        Me.BlkCnt.AutoSize = True
        Me.BlkCnt.Name = "BlkCnt"
        Me.BlkCnt.Text = "Show the Number of Inserts"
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
        Me.Cancel.Text = "Cancel"
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        '
        'BlkLegend
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(280, 340)
        Me.Controls.Add(Me.BlkLst)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "BlkLegend"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Block Legend"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents BlkLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblSpc As System.Windows.Forms.Label
    Friend WithEvents RowSpc As System.Windows.Forms.TextBox
    Friend WithEvents LblHgt As System.Windows.Forms.Label
    Friend WithEvents TxtHgt As System.Windows.Forms.TextBox
    Friend WithEvents BlkCnt As System.Windows.Forms.CheckBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
