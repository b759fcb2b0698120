<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DwgImpFilter
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LstLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LayLst = New System.Windows.Forms.CheckedListBox()
        Me.TypLst = New System.Windows.Forms.CheckedListBox()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SrcFil = New System.Windows.Forms.TextBox()
        Me.SrcBrw = New System.Windows.Forms.Button()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.ResMsg = New System.Windows.Forms.Label()
        Me.PrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'LstLyo
        '
        Me.LstLyo.ColumnCount = 2
        Me.LstLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LstLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LstLyo.Controls.Add(Me.Label2, 0, 0)
        Me.LstLyo.Controls.Add(Me.Label3, 1, 0)
        Me.LstLyo.Controls.Add(Me.LayLst, 0, 1)
        Me.LstLyo.Controls.Add(Me.TypLst, 1, 1)
        Me.LstLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstLyo.Name = "LstLyo"
        Me.LstLyo.RowCount = 2
        Me.LstLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LstLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Layers"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Object Types"
        '
        'LayLst
        '
        Me.LayLst.CheckOnClick = True
        Me.LayLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayLst.Name = "LayLst"
        '
        'TypLst
        '
        Me.TypLst.CheckOnClick = True
        Me.TypLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TypLst.Name = "TypLst"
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
        'DwgImpFilter
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(480, 360)
        Me.Controls.Add(Me.LstLyo)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "DwgImpFilter"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Import Filtered Objects"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LstLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LayLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents TypLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SrcFil As System.Windows.Forms.TextBox
    Friend WithEvents SrcBrw As System.Windows.Forms.Button
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents ResMsg As System.Windows.Forms.Label
End Class
