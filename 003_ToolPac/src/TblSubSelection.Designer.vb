<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class TblSubSelection
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.RngLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.TblBtn = New System.Windows.Forms.Button()
        Me.RngTxt = New System.Windows.Forms.TextBox()
        Me.SelBtn = New System.Windows.Forms.Button()
        Me.CelLst = New System.Windows.Forms.ListBox()
        Me.RngLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'RngLyo
        '
        Me.RngLyo.AutoSize = True
        Me.RngLyo.ColumnCount = 3
        Me.RngLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.RngLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RngLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.RngLyo.Controls.Add(Me.TblBtn, 0, 0)
        Me.RngLyo.Controls.Add(Me.RngTxt, 1, 0)
        Me.RngLyo.Controls.Add(Me.SelBtn, 2, 0)
        Me.RngLyo.Dock = System.Windows.Forms.DockStyle.Top
        Me.RngLyo.Name = "RngLyo"
        Me.RngLyo.RowCount = 1
        '
        'TblBtn
        '
        Me.TblBtn.AutoSize = True
        Me.TblBtn.Name = "TblBtn"
        Me.TblBtn.Text = "Table <"
        '
        'RngTxt
        '
        Me.RngTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RngTxt.Name = "RngTxt"
        '
        'SelBtn
        '
        Me.SelBtn.AutoSize = True
        Me.SelBtn.Name = "SelBtn"
        Me.SelBtn.Text = "Select"
        '
        'CelLst
        '
        Me.CelLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CelLst.Name = "CelLst"
        '
        'TblSubSelection
        '
        Me.Controls.Add(Me.CelLst)
        Me.Controls.Add(Me.RngLyo)
        Me.Name = "TblSubSelection"
        Me.Size = New System.Drawing.Size(230, 265)
        Me.RngLyo.ResumeLayout(False)
        Me.RngLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents RngLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TblBtn As System.Windows.Forms.Button
    Friend WithEvents RngTxt As System.Windows.Forms.TextBox
    Friend WithEvents SelBtn As System.Windows.Forms.Button
    Friend WithEvents CelLst As System.Windows.Forms.ListBox
End Class
