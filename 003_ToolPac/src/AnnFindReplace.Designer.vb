<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AnnFindReplace
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FndTxt = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.RepTxt = New System.Windows.Forms.TextBox()
        Me.MatCas = New System.Windows.Forms.CheckBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.ResMsg = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'PrmLyo
        '
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.ColumnCount = 2
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.Controls.Add(Me.Label1, 0, 0)
        Me.PrmLyo.Controls.Add(Me.FndTxt, 1, 0)
        Me.PrmLyo.Controls.Add(Me.Label2, 0, 1)
        Me.PrmLyo.Controls.Add(Me.RepTxt, 1, 1)
        Me.PrmLyo.Controls.Add(Me.MatCas, 1, 2)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 3
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Text = "Find"
        '
        'FndTxt
        '
        Me.FndTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FndTxt.Name = "FndTxt"
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.AutoSize = True
        Me.Label2.Text = "Replace With"
        '
        'RepTxt
        '
        Me.RepTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RepTxt.Name = "RepTxt"
        '
        'MatCas
        '
        Me.MatCas.AutoSize = True
        Me.MatCas.Name = "MatCas"
        Me.MatCas.Text = "Match Case"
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
        Me.Accept.AutoSize = True
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "Replace All"
        '
        'ResMsg
        '
        Me.ResMsg.AutoSize = True
        Me.ResMsg.Name = "ResMsg"
        Me.ResMsg.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        '
        'AnnFindReplace
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 130)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AnnFindReplace"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Find and Replace"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FndTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RepTxt As System.Windows.Forms.TextBox
    Friend WithEvents MatCas As System.Windows.Forms.CheckBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents ResMsg As System.Windows.Forms.Label
End Class
