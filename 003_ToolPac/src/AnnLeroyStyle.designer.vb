<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AnnLeroyStyle
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TooTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.ShoHlp = New System.Windows.Forms.Button()
        Me.SclFrm = New System.Windows.Forms.GroupBox()
        Me.SclLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.SclLst = New System.Windows.Forms.ListBox()
        Me.SclTxt = New System.Windows.Forms.TextBox()
        Me.LerFrm = New System.Windows.Forms.GroupBox()
        Me.LerLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.SizLst = New System.Windows.Forms.ListBox()
        Me.FntFrm = New System.Windows.Forms.GroupBox()
        Me.FntLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.OblTxt = New System.Windows.Forms.TextBox()
        Me.WidTxt = New System.Windows.Forms.TextBox()
        Me.NamLbl = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NamTxt = New System.Windows.Forms.TextBox()
        Me.FrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SclFrm.SuspendLayout()
        Me.SclLyo.SuspendLayout()
        Me.LerFrm.SuspendLayout()
        Me.LerLyo.SuspendLayout()
        Me.FntFrm.SuspendLayout()
        Me.FntLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'FrmLyo
        '
        Me.FrmLyo.AutoSize = True
        Me.FrmLyo.ColumnCount = 3
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 1)
        Me.FrmLyo.Controls.Add(Me.SclFrm, 0, 0)
        Me.FrmLyo.Controls.Add(Me.LerFrm, 1, 0)
        Me.FrmLyo.Controls.Add(Me.FntFrm, 2, 0)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(3, 3)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 2
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.Size = New System.Drawing.Size(378, 255)
        '
        'BtnLyo
        '
        Me.BtnLyo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.ColumnCount = 3
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 3)
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.BtnLyo.Controls.Add(Me.Accept, 0, 0)
        Me.BtnLyo.Controls.Add(Me.Cancel, 1, 0)
        Me.BtnLyo.Controls.Add(Me.ShoHlp, 2, 0)
        Me.BtnLyo.Location = New System.Drawing.Point(105, 225)
        Me.BtnLyo.Name = "BtnLyo"
        Me.BtnLyo.RowCount = 1
        Me.BtnLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BtnLyo.Size = New System.Drawing.Size(168, 27)
        '
        'Accept
        '
        Me.Accept.AutoSize = True
        Me.Accept.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Accept.Location = New System.Drawing.Point(3, 2)
        Me.Accept.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(50, 23)
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.AutoSize = True
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Cancel.Location = New System.Drawing.Point(59, 2)
        Me.Cancel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(50, 23)
        Me.Cancel.Text = "Cancel"
        '
        'ShoHlp
        '
        Me.ShoHlp.AutoSize = True
        Me.ShoHlp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShoHlp.Location = New System.Drawing.Point(115, 2)
        Me.ShoHlp.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Size = New System.Drawing.Size(50, 23)
        Me.ShoHlp.Text = "Help"
        '
        'SclFrm
        '
        Me.SclFrm.Controls.Add(Me.SclLyo)
        Me.SclFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SclFrm.Location = New System.Drawing.Point(3, 3)
        Me.SclFrm.Name = "SclFrm"
        Me.SclFrm.Size = New System.Drawing.Size(83, 216)
        Me.SclFrm.Text = "Scale"
        '
        'SclLyo
        '
        Me.SclLyo.ColumnCount = 1
        Me.SclLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SclLyo.Controls.Add(Me.SclLst, 0, 0)
        Me.SclLyo.Controls.Add(Me.SclTxt, 0, 1)
        Me.SclLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SclLyo.Location = New System.Drawing.Point(3, 16)
        Me.SclLyo.Name = "SclLyo"
        Me.SclLyo.RowCount = 2
        Me.SclLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SclLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.SclLyo.Size = New System.Drawing.Size(77, 197)
        '
        'SclLst
        '
        Me.SclLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SclLst.FormattingEnabled = True
        Me.SclLst.Location = New System.Drawing.Point(3, 3)
        Me.SclLst.Name = "SclLst"
        Me.SclLst.Size = New System.Drawing.Size(71, 165)
        '
        'SclTxt
        '
        Me.SclTxt.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SclTxt.Location = New System.Drawing.Point(3, 174)
        Me.SclTxt.Name = "SclTxt"
        Me.SclTxt.Size = New System.Drawing.Size(71, 20)
        '
        'LerFrm
        '
        Me.LerFrm.Controls.Add(Me.LerLyo)
        Me.LerFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LerFrm.Location = New System.Drawing.Point(92, 3)
        Me.LerFrm.Name = "LerFrm"
        Me.LerFrm.Size = New System.Drawing.Size(83, 216)
        Me.LerFrm.Text = "Leroy"
        '
        'LerLyo
        '
        Me.LerLyo.ColumnCount = 1
        Me.LerLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LerLyo.Controls.Add(Me.SizLst, 0, 0)
        Me.LerLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LerLyo.Location = New System.Drawing.Point(3, 16)
        Me.LerLyo.Name = "LerLyo"
        Me.LerLyo.RowCount = 1
        Me.LerLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LerLyo.Size = New System.Drawing.Size(77, 197)
        '
        'SizLst
        '
        Me.SizLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SizLst.FormattingEnabled = True
        Me.SizLst.Location = New System.Drawing.Point(3, 3)
        Me.SizLst.Name = "SizLst"
        Me.SizLst.Size = New System.Drawing.Size(71, 191)
        '
        'FntFrm
        '
        Me.FntFrm.Controls.Add(Me.FntLyo)
        Me.FntFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FntFrm.Location = New System.Drawing.Point(181, 3)
        Me.FntFrm.Name = "FntFrm"
        Me.FntFrm.Size = New System.Drawing.Size(194, 216)
        Me.FntFrm.Text = "Font"
        '
        'FntLyo
        '
        Me.FntLyo.ColumnCount = 2
        Me.FntLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FntLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FntLyo.Controls.Add(Me.OblTxt, 1, 2)
        Me.FntLyo.Controls.Add(Me.WidTxt, 1, 1)
        Me.FntLyo.Controls.Add(Me.NamLbl, 0, 0)
        Me.FntLyo.Controls.Add(Me.Label1, 0, 1)
        Me.FntLyo.Controls.Add(Me.Label2, 0, 2)
        Me.FntLyo.Controls.Add(Me.NamTxt, 1, 0)
        Me.FntLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FntLyo.Location = New System.Drawing.Point(3, 16)
        Me.FntLyo.Name = "FntLyo"
        Me.FntLyo.RowCount = 4
        Me.FntLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FntLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FntLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FntLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FntLyo.Size = New System.Drawing.Size(188, 197)
        '
        'OblTxt
        '
        Me.OblTxt.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OblTxt.Location = New System.Drawing.Point(55, 55)
        Me.OblTxt.Name = "OblTxt"
        Me.OblTxt.Size = New System.Drawing.Size(130, 20)
        '
        'WidTxt
        '
        Me.WidTxt.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WidTxt.Location = New System.Drawing.Point(55, 29)
        Me.WidTxt.Name = "WidTxt"
        Me.WidTxt.Size = New System.Drawing.Size(130, 20)
        '
        'NamLbl
        '
        Me.NamLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.NamLbl.AutoSize = True
        Me.NamLbl.Location = New System.Drawing.Point(11, 6)
        Me.NamLbl.Name = "NamLbl"
        Me.NamLbl.Size = New System.Drawing.Size(38, 13)
        Me.NamLbl.Text = "Name:"
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.Text = "Width:"
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 13)
        Me.Label2.Text = "Oblique:"
        '
        'NamTxt
        '
        Me.NamTxt.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NamTxt.Location = New System.Drawing.Point(55, 3)
        Me.NamTxt.Name = "NamTxt"
        Me.NamTxt.Size = New System.Drawing.Size(130, 20)
        '
        'AnnLeroyStyle
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(384, 261)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(360, 280)
        Me.Name = "AnnLeroyStyle"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Leroy Style Create"
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.SclFrm.ResumeLayout(False)
        Me.SclLyo.ResumeLayout(False)
        Me.SclLyo.PerformLayout()
        Me.LerFrm.ResumeLayout(False)
        Me.LerLyo.ResumeLayout(False)
        Me.FntFrm.ResumeLayout(False)
        Me.FntLyo.ResumeLayout(False)
        Me.FntLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TooTip As System.Windows.Forms.ToolTip
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnLyo As System.Windows.Forms.TableLayoutPanel
    Public WithEvents Accept As System.Windows.Forms.Button
    Public WithEvents Cancel As System.Windows.Forms.Button
    Public WithEvents ShoHlp As System.Windows.Forms.Button
    Friend WithEvents SclFrm As System.Windows.Forms.GroupBox
    Friend WithEvents SclLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LerFrm As System.Windows.Forms.GroupBox
    Friend WithEvents LerLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FntFrm As System.Windows.Forms.GroupBox
    Friend WithEvents FntLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OblTxt As System.Windows.Forms.TextBox
    Friend WithEvents WidTxt As System.Windows.Forms.TextBox
    Friend WithEvents NamLbl As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NamTxt As System.Windows.Forms.TextBox
    Friend WithEvents SclLst As System.Windows.Forms.ListBox
    Friend WithEvents SclTxt As System.Windows.Forms.TextBox
    Friend WithEvents SizLst As System.Windows.Forms.ListBox


End Class
