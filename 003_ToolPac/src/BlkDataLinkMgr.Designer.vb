<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class BlkDataLinkMgr
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LnkLst = New System.Windows.Forms.ListView()
        Me.ColBlk = New System.Windows.Forms.ColumnHeader()
        Me.ColFil = New System.Windows.Forms.ColumnHeader()
        Me.ColTbl = New System.Windows.Forms.ColumnHeader()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BlkLst = New System.Windows.Forms.ComboBox()
        Me.FilNam = New System.Windows.Forms.TextBox()
        Me.FilBrw = New System.Windows.Forms.Button()
        Me.TblLst = New System.Windows.Forms.ComboBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.LnkDel = New System.Windows.Forms.Button()
        Me.LnkAdd = New System.Windows.Forms.Button()
        Me.PrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'LnkLst
        '
        Me.LnkLst.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColBlk, Me.ColFil, Me.ColTbl})
        Me.LnkLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LnkLst.FullRowSelect = True
        Me.LnkLst.HideSelection = False
        Me.LnkLst.Name = "LnkLst"
        Me.LnkLst.View = System.Windows.Forms.View.Details
        Me.ColBlk.Text = "Block"
        Me.ColBlk.Width = 120
        Me.ColFil.Text = "Data File"
        Me.ColFil.Width = 240
        Me.ColTbl.Text = "Table"
        Me.ColTbl.Width = 100
        '
        'PrmLyo
        '
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.ColumnCount = 3
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.Controls.Add(Me.Label1, 0, 0)
        Me.PrmLyo.Controls.Add(Me.BlkLst, 1, 0)
        Me.PrmLyo.Controls.Add(Me.Label2, 0, 1)
        Me.PrmLyo.Controls.Add(Me.FilNam, 1, 1)
        Me.PrmLyo.Controls.Add(Me.FilBrw, 2, 1)
        Me.PrmLyo.Controls.Add(Me.Label3, 0, 2)
        Me.PrmLyo.Controls.Add(Me.TblLst, 1, 2)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Top
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 3
        Me.Label1.AutoSize = True
        Me.Label1.Text = "Block"
        Me.Label2.AutoSize = True
        Me.Label2.Text = "Data File"
        Me.Label3.AutoSize = True
        Me.Label3.Text = "Table"
        Me.BlkLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlkLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BlkLst.Name = "BlkLst"
        Me.FilNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilNam.Name = "FilNam"
        Me.FilBrw.AutoSize = True
        Me.FilBrw.Name = "FilBrw"
        Me.FilBrw.Text = "..."
        Me.TblLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TblLst.Name = "TblLst"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.LnkDel)
        Me.BtnLyo.Controls.Add(Me.LnkAdd)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.LnkDel.Name = "LnkDel"
        Me.LnkDel.Text = "Remove"
        Me.LnkAdd.Name = "LnkAdd"
        Me.LnkAdd.Text = "Add"
        '
        'BlkDataLinkMgr
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(480, 320)
        Me.Controls.Add(Me.LnkLst)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "BlkDataLinkMgr"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Block Data Links"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LnkLst As System.Windows.Forms.ListView
    Friend WithEvents ColBlk As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColFil As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColTbl As System.Windows.Forms.ColumnHeader
    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BlkLst As System.Windows.Forms.ComboBox
    Friend WithEvents FilNam As System.Windows.Forms.TextBox
    Friend WithEvents FilBrw As System.Windows.Forms.Button
    Friend WithEvents TblLst As System.Windows.Forms.ComboBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents LnkDel As System.Windows.Forms.Button
    Friend WithEvents LnkAdd As System.Windows.Forms.Button
End Class
