<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class BlkRedefine
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.BlkLst = New System.Windows.Forms.CheckedListBox()
        Me.FolLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FolNam = New System.Windows.Forms.TextBox()
        Me.FolBrw = New System.Windows.Forms.Button()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.FolLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'BlkLst
        '
        Me.BlkLst.CheckOnClick = True
        Me.BlkLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlkLst.Name = "BlkLst"
        '
        'FolLyo
        '
        Me.FolLyo.AutoSize = True
        Me.FolLyo.ColumnCount = 3
        Me.FolLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FolLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FolLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FolLyo.Controls.Add(Me.Label1, 0, 0)
        Me.FolLyo.Controls.Add(Me.FolNam, 1, 0)
        Me.FolLyo.Controls.Add(Me.FolBrw, 2, 0)
        Me.FolLyo.Dock = System.Windows.Forms.DockStyle.Top
        Me.FolLyo.Name = "FolLyo"
        Me.FolLyo.RowCount = 1
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Drawings Folder"
        '
        'FolNam
        '
        Me.FolNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FolNam.Name = "FolNam"
        '
        'FolBrw
        '
        Me.FolBrw.Name = "FolBrw"
        Me.FolBrw.Size = New System.Drawing.Size(30, 23)
        Me.FolBrw.Text = "..."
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
        Me.Accept.Text = "Redefine"
        '
        'BlkRedefine
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 360)
        Me.Controls.Add(Me.BlkLst)
        Me.Controls.Add(Me.FolLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "BlkRedefine"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Redefine Blocks from Drawings"
        Me.FolLyo.ResumeLayout(False)
        Me.FolLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents BlkLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents FolLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FolNam As System.Windows.Forms.TextBox
    Friend WithEvents FolBrw As System.Windows.Forms.Button
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
