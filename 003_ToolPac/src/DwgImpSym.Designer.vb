<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DwgImpSym
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SymLst = New System.Windows.Forms.CheckedListBox()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SrcFil = New System.Windows.Forms.TextBox()
        Me.SrcBrw = New System.Windows.Forms.Button()
        Me.OptLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.RepDup = New System.Windows.Forms.CheckBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.ResMsg = New System.Windows.Forms.Label()
        Me.PrmLyo.SuspendLayout()
        Me.OptLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'SymLst
        '
        Me.SymLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SymLst.CheckOnClick = True
        Me.SymLst.HorizontalScrollbar = True
        Me.SymLst.Name = "SymLst"
        '
        'PrmLyo
        '
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.ColumnCount = 3
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.Controls.Add(Me.Label1, 0, 0)
        Me.PrmLyo.Controls.Add(Me.SrcFil, 1, 0)
        Me.PrmLyo.Controls.Add(Me.SrcBrw, 2, 0)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Top
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 1
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Source Drawing"
        '
        'SrcFil
        '
        Me.SrcFil.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SrcFil.Name = "SrcFil"
        '
        'SrcBrw
        '
        Me.SrcBrw.AutoSize = True
        Me.SrcBrw.Name = "SrcBrw"
        Me.SrcBrw.Text = "..."
        '
        'OptLyo
        '
        Me.OptLyo.AutoSize = True
        Me.OptLyo.ColumnCount = 1
        Me.OptLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.OptLyo.Controls.Add(Me.RepDup, 0, 0)
        Me.OptLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.OptLyo.Name = "OptLyo"
        Me.OptLyo.RowCount = 1
        '
        'RepDup
        '
        Me.RepDup.AutoSize = True
        Me.RepDup.Name = "RepDup"
        Me.RepDup.Text = "Replace Existing"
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
        Me.Accept.Text = "Import"
        '
        'ResMsg
        '
        Me.ResMsg.AutoSize = True
        Me.ResMsg.Name = "ResMsg"
        Me.ResMsg.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        '
        'DwgImpSym
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(420, 340)
        Me.Controls.Add(Me.SymLst)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.OptLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "DwgImpSym"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Import"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.OptLyo.ResumeLayout(False)
        Me.OptLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents SymLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SrcFil As System.Windows.Forms.TextBox
    Friend WithEvents SrcBrw As System.Windows.Forms.Button
    Friend WithEvents OptLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RepDup As System.Windows.Forms.CheckBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents ResMsg As System.Windows.Forms.Label
End Class
