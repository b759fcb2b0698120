<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class BlkInsertOnObj
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.LblNam = New System.Windows.Forms.Label()
        Me.BlkNam = New System.Windows.Forms.ComboBox()
        Me.LblScl = New System.Windows.Forms.Label()
        Me.BlkScl = New System.Windows.Forms.TextBox()
        Me.ObjLay = New System.Windows.Forms.CheckBox()
        Me.ObjDel = New System.Windows.Forms.CheckBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.ShoHlp = New System.Windows.Forms.Button()
        Me.PrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrmLyo
        '
        Me.PrmLyo.ColumnCount = 2
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.Controls.Add(Me.LblNam, 0, 0)
        Me.PrmLyo.Controls.Add(Me.BlkNam, 1, 0)
        Me.PrmLyo.Controls.Add(Me.LblScl, 0, 1)
        Me.PrmLyo.Controls.Add(Me.BlkScl, 1, 1)
        Me.PrmLyo.Controls.Add(Me.ObjLay, 1, 2)
        Me.PrmLyo.Controls.Add(Me.ObjDel, 1, 3)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 4
        '
        'LblNam
        '
        Me.LblNam.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblNam.AutoSize = True
        Me.LblNam.Name = "LblNam"
        Me.LblNam.Text = "Block:"
        '
        'BlkNam
        '
        Me.BlkNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlkNam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BlkNam.Name = "BlkNam"
        '
        'LblScl
        '
        Me.LblScl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblScl.AutoSize = True
        Me.LblScl.Name = "LblScl"
        Me.LblScl.Text = "Scale:"
        '
        'BlkScl
        '
        Me.BlkScl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlkScl.Name = "BlkScl"
        '
        'ObjLay
        '
        Me.ObjLay.AutoSize = True
        Me.ObjLay.Name = "ObjLay"
        Me.ObjLay.Text = "On the Object's Layer"
        '
        'ObjDel
        '
        Me.ObjDel.AutoSize = True
        Me.ObjDel.Name = "ObjDel"
        Me.ObjDel.Text = "Erase the Objects"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Controls.Add(Me.ShoHlp)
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
        'ShoHlp
        '
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Text = "Help"
        '
        'BlkInsertOnObj
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 150)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BlkInsertOnObj"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Insert Block on Objects"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblNam As System.Windows.Forms.Label
    Friend WithEvents BlkNam As System.Windows.Forms.ComboBox
    Friend WithEvents LblScl As System.Windows.Forms.Label
    Friend WithEvents BlkScl As System.Windows.Forms.TextBox
    Friend WithEvents ObjLay As System.Windows.Forms.CheckBox
    Friend WithEvents ObjDel As System.Windows.Forms.CheckBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents ShoHlp As System.Windows.Forms.Button
End Class
