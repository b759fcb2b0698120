<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DwgCompDetail
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FilOne = New System.Windows.Forms.TextBox()
        Me.BrwOne = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.FilTwo = New System.Windows.Forms.TextBox()
        Me.BrwTwo = New System.Windows.Forms.Button()
        Me.ResLst = New System.Windows.Forms.ListBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.ResMsg = New System.Windows.Forms.Label()
        Me.PrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrmLyo
        '
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.ColumnCount = 3
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.Controls.Add(Me.Label1, 0, 0)
        Me.PrmLyo.Controls.Add(Me.FilOne, 1, 0)
        Me.PrmLyo.Controls.Add(Me.BrwOne, 2, 0)
        Me.PrmLyo.Controls.Add(Me.Label2, 0, 1)
        Me.PrmLyo.Controls.Add(Me.FilTwo, 1, 1)
        Me.PrmLyo.Controls.Add(Me.BrwTwo, 2, 1)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Top
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 2
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "First Drawing (blank: current)"
        '
        'FilOne
        '
        Me.FilOne.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilOne.Name = "FilOne"
        '
        'BrwOne
        '
        Me.BrwOne.AutoSize = True
        Me.BrwOne.Name = "BrwOne"
        Me.BrwOne.Text = "..."
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.AutoSize = True
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Second Drawing"
        '
        'FilTwo
        '
        Me.FilTwo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilTwo.Name = "FilTwo"
        '
        'BrwTwo
        '
        Me.BrwTwo.AutoSize = True
        Me.BrwTwo.Name = "BrwTwo"
        Me.BrwTwo.Text = "..."
        '
        'ResLst
        '
        Me.ResLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResLst.HorizontalScrollbar = True
        Me.ResLst.Name = "ResLst"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.ResMsg)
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
        Me.Accept.Text = "Compare"
        '
        'ResMsg
        '
        Me.ResMsg.AutoSize = True
        Me.ResMsg.Name = "ResMsg"
        Me.ResMsg.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        '
        'DwgCompDetail
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(560, 360)
        Me.Controls.Add(Me.ResLst)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "DwgCompDetail"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Compare Drawings"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FilOne As System.Windows.Forms.TextBox
    Friend WithEvents BrwOne As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FilTwo As System.Windows.Forms.TextBox
    Friend WithEvents BrwTwo As System.Windows.Forms.Button
    Friend WithEvents ResLst As System.Windows.Forms.ListBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents ResMsg As System.Windows.Forms.Label
End Class
