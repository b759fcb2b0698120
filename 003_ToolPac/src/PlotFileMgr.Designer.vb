<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PlotFileMgr
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.PltDir = New System.Windows.Forms.TextBox()
        Me.FilLst = New System.Windows.Forms.ListBox()
        Me.NewNam = New System.Windows.Forms.TextBox()
        Me.FilRen = New System.Windows.Forms.Button()
        Me.FilDel = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.PrmLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrmLyo
        '
        Me.PrmLyo.ColumnCount = 3
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.Controls.Add(Me.PltDir, 0, 0)
        Me.PrmLyo.SetColumnSpan(Me.PltDir, 3)
        Me.PrmLyo.Controls.Add(Me.FilLst, 0, 1)
        Me.PrmLyo.SetColumnSpan(Me.FilLst, 3)
        Me.PrmLyo.Controls.Add(Me.NewNam, 0, 2)
        Me.PrmLyo.Controls.Add(Me.FilRen, 1, 2)
        Me.PrmLyo.Controls.Add(Me.FilDel, 2, 2)
        Me.PrmLyo.Controls.Add(Me.Cancel, 2, 3)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 4
        Me.PrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'PltDir
        '
        Me.PltDir.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PltDir.Name = "PltDir"
        '
        'FilLst
        '
        Me.FilLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilLst.Name = "FilLst"
        Me.FilLst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'NewNam
        '
        Me.NewNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NewNam.Name = "NewNam"
        '
        'FilRen
        '
        Me.FilRen.Name = "FilRen"
        Me.FilRen.Text = "Rename"
        '
        'FilDel
        '
        Me.FilDel.Name = "FilDel"
        Me.FilDel.Text = "Delete"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        '
        'PlotFileMgr
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 320)
        Me.Controls.Add(Me.PrmLyo)
        Me.Name = "PlotFileMgr"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Plot Files"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PltDir As System.Windows.Forms.TextBox
    Friend WithEvents FilLst As System.Windows.Forms.ListBox
    Friend WithEvents NewNam As System.Windows.Forms.TextBox
    Friend WithEvents FilRen As System.Windows.Forms.Button
    Friend WithEvents FilDel As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
