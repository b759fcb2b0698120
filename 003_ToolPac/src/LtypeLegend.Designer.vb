<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LtypeLegend
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LtpLst = New System.Windows.Forms.CheckedListBox()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.LblSpc = New System.Windows.Forms.Label()
        Me.RowSpc = New System.Windows.Forms.TextBox()
        Me.LblHgt = New System.Windows.Forms.Label()
        Me.TxtHgt = New System.Windows.Forms.TextBox()
        Me.LblLen = New System.Windows.Forms.Label()
        Me.LinLen = New System.Windows.Forms.TextBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.PrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'LtpLst
        '
        Me.LtpLst.CheckOnClick = True
        Me.LtpLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LtpLst.Name = "LtpLst"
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
        Me.PrmLyo.Controls.Add(Me.LblLen, 0, 2)
        Me.PrmLyo.Controls.Add(Me.LinLen, 1, 2)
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
        'LinLen
        '
        Me.LinLen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinLen.Name = "LinLen"
        '
        'LblLen
        '
        Me.LblLen.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblLen.AutoSize = True
        Me.LblLen.Name = "LblLen"
        Me.LblLen.Text = "Line Length:"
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
        'LtypeLegend
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(280, 340)
        Me.Controls.Add(Me.LtpLst)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "LtypeLegend"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Linetype Legend"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LtpLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblSpc As System.Windows.Forms.Label
    Friend WithEvents RowSpc As System.Windows.Forms.TextBox
    Friend WithEvents LblHgt As System.Windows.Forms.Label
    Friend WithEvents TxtHgt As System.Windows.Forms.TextBox
    Friend WithEvents LblLen As System.Windows.Forms.Label
    Friend WithEvents LinLen As System.Windows.Forms.TextBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
