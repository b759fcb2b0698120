<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ObjAcqProps
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SrcSel = New System.Windows.Forms.Button()
        Me.TooTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.SrcTyp = New System.Windows.Forms.Label()
        Me.BlkLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.AttJus = New System.Windows.Forms.CheckBox()
        Me.AttStr = New System.Windows.Forms.CheckBox()
        Me.AttRot = New System.Windows.Forms.CheckBox()
        Me.BlkRot = New System.Windows.Forms.CheckBox()
        Me.BlkScl = New System.Windows.Forms.CheckBox()
        Me.AttPos = New System.Windows.Forms.CheckBox()
        Me.AttCol = New System.Windows.Forms.CheckBox()
        Me.BlkTog = New System.Windows.Forms.CheckBox()
        Me.GenLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.ColTog = New System.Windows.Forms.CheckBox()
        Me.ThkTog = New System.Windows.Forms.CheckBox()
        Me.LwtTog = New System.Windows.Forms.CheckBox()
        Me.LtsTog = New System.Windows.Forms.CheckBox()
        Me.LtpTog = New System.Windows.Forms.CheckBox()
        Me.LayTog = New System.Windows.Forms.CheckBox()
        Me.ColStr = New System.Windows.Forms.Label()
        Me.LayStr = New System.Windows.Forms.Label()
        Me.LtpStr = New System.Windows.Forms.Label()
        Me.LtsStr = New System.Windows.Forms.Label()
        Me.LwtStr = New System.Windows.Forms.Label()
        Me.ThkStr = New System.Windows.Forms.Label()
        Me.SrcLab = New System.Windows.Forms.Label()
        Me.BtnLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.ShoHlp = New System.Windows.Forms.Button()
        Me.GenTog = New System.Windows.Forms.CheckBox()
        Me.FrmLyo.SuspendLayout()
        Me.BlkLyo.SuspendLayout()
        Me.GenLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'SrcSel
        '
        Me.SrcSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SrcSel.AutoSize = True
        Me.SrcSel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.SrcSel.Location = New System.Drawing.Point(19, 22)
        Me.SrcSel.Name = "SrcSel"
        Me.SrcSel.Size = New System.Drawing.Size(57, 23)
        Me.SrcSel.Text = "< Object"
        '
        'FrmLyo
        '
        Me.FrmLyo.AutoSize = True
        Me.FrmLyo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FrmLyo.ColumnCount = 3
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(Me.SrcTyp, 2, 1)
        Me.FrmLyo.Controls.Add(Me.BlkLyo, 1, 5)
        Me.FrmLyo.Controls.Add(Me.BlkTog, 0, 4)
        Me.FrmLyo.Controls.Add(Me.GenLyo, 1, 3)
        Me.FrmLyo.Controls.Add(Me.SrcLab, 0, 0)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 6)
        Me.FrmLyo.Controls.Add(Me.SrcSel, 1, 1)
        Me.FrmLyo.Controls.Add(Me.GenTog, 0, 2)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(3, 3)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 8
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.FrmLyo.Size = New System.Drawing.Size(194, 212)
        '
        'SrcTyp
        '
        Me.SrcTyp.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SrcTyp.AutoSize = True
        Me.SrcTyp.Location = New System.Drawing.Point(82, 27)
        Me.SrcTyp.Margin = New System.Windows.Forms.Padding(3)
        Me.SrcTyp.Name = "SrcTyp"
        Me.SrcTyp.Size = New System.Drawing.Size(16, 13)
        Me.SrcTyp.Text = "..."
        '
        'BlkLyo
        '
        Me.BlkLyo.AutoSize = True
        Me.BlkLyo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BlkLyo.ColumnCount = 1
        Me.FrmLyo.SetColumnSpan(Me.BlkLyo, 2)
        Me.BlkLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.BlkLyo.Controls.Add(Me.AttJus, 0, 3)
        Me.BlkLyo.Controls.Add(Me.AttStr, 0, 6)
        Me.BlkLyo.Controls.Add(Me.AttRot, 0, 5)
        Me.BlkLyo.Controls.Add(Me.BlkRot, 0, 0)
        Me.BlkLyo.Controls.Add(Me.BlkScl, 0, 1)
        Me.BlkLyo.Controls.Add(Me.AttPos, 0, 4)
        Me.BlkLyo.Controls.Add(Me.AttCol, 0, 2)
        Me.BlkLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlkLyo.Enabled = False
        Me.BlkLyo.Location = New System.Drawing.Point(19, 241)
        Me.BlkLyo.Name = "BlkLyo"
        Me.BlkLyo.RowCount = 7
        Me.BlkLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.BlkLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.BlkLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.BlkLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.BlkLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.BlkLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.BlkLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.BlkLyo.Size = New System.Drawing.Size(172, 161)
        '
        'AttJus
        '
        Me.AttJus.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.AttJus.AutoSize = True
        Me.AttJus.Location = New System.Drawing.Point(3, 72)
        Me.AttJus.Name = "AttJus"
        Me.AttJus.Size = New System.Drawing.Size(123, 17)
        Me.AttJus.Text = "Attribute Justification"
        '
        'AttStr
        '
        Me.AttStr.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.AttStr.AutoSize = True
        Me.AttStr.Location = New System.Drawing.Point(3, 141)
        Me.AttStr.Name = "AttStr"
        Me.AttStr.Size = New System.Drawing.Size(100, 17)
        Me.AttStr.Text = "Attribute Strings"
        '
        'AttRot
        '
        Me.AttRot.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.AttRot.AutoSize = True
        Me.AttRot.Location = New System.Drawing.Point(3, 118)
        Me.AttRot.Name = "AttRot"
        Me.AttRot.Size = New System.Drawing.Size(113, 17)
        Me.AttRot.Text = "Attribute Rotations"
        '
        'BlkRot
        '
        Me.BlkRot.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.BlkRot.AutoSize = True
        Me.BlkRot.Location = New System.Drawing.Point(3, 3)
        Me.BlkRot.Name = "BlkRot"
        Me.BlkRot.Size = New System.Drawing.Size(95, 17)
        Me.BlkRot.Text = "Insert Rotation"
        '
        'BlkScl
        '
        Me.BlkScl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.BlkScl.AutoSize = True
        Me.BlkScl.Location = New System.Drawing.Point(3, 26)
        Me.BlkScl.Name = "BlkScl"
        Me.BlkScl.Size = New System.Drawing.Size(82, 17)
        Me.BlkScl.Text = "Insert Scale"
        '
        'AttPos
        '
        Me.AttPos.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.AttPos.AutoSize = True
        Me.AttPos.Location = New System.Drawing.Point(3, 95)
        Me.AttPos.Name = "AttPos"
        Me.AttPos.Size = New System.Drawing.Size(110, 17)
        Me.AttPos.Text = "Attribute Positions"
        '
        'AttCol
        '
        Me.AttCol.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.AttCol.AutoSize = True
        Me.AttCol.Location = New System.Drawing.Point(3, 49)
        Me.AttCol.Name = "AttCol"
        Me.AttCol.Size = New System.Drawing.Size(97, 17)
        Me.AttCol.Text = "Attribute Colors"
        '
        'BlkTog
        '
        Me.BlkTog.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.BlkTog.AutoSize = True
        Me.FrmLyo.SetColumnSpan(Me.BlkTog, 2)
        Me.BlkTog.Enabled = False
        Me.BlkTog.Location = New System.Drawing.Point(3, 218)
        Me.BlkTog.Name = "BlkTog"
        Me.BlkTog.Size = New System.Drawing.Size(58, 17)
        Me.BlkTog.Text = "Blocks"
        '
        'GenLyo
        '
        Me.GenLyo.AutoSize = True
        Me.GenLyo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GenLyo.ColumnCount = 2
        Me.FrmLyo.SetColumnSpan(Me.GenLyo, 2)
        Me.GenLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.GenLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GenLyo.Controls.Add(Me.ColTog, 0, 0)
        Me.GenLyo.Controls.Add(Me.ThkTog, 0, 5)
        Me.GenLyo.Controls.Add(Me.LwtTog, 0, 4)
        Me.GenLyo.Controls.Add(Me.LtsTog, 0, 3)
        Me.GenLyo.Controls.Add(Me.LtpTog, 0, 2)
        Me.GenLyo.Controls.Add(Me.LayTog, 0, 1)
        Me.GenLyo.Controls.Add(Me.ColStr, 1, 0)
        Me.GenLyo.Controls.Add(Me.LayStr, 1, 1)
        Me.GenLyo.Controls.Add(Me.LtpStr, 1, 2)
        Me.GenLyo.Controls.Add(Me.LtsStr, 1, 3)
        Me.GenLyo.Controls.Add(Me.LwtStr, 1, 4)
        Me.GenLyo.Controls.Add(Me.ThkStr, 1, 5)
        Me.GenLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GenLyo.Location = New System.Drawing.Point(19, 74)
        Me.GenLyo.Name = "GenLyo"
        Me.GenLyo.RowCount = 6
        Me.GenLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.GenLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.GenLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.GenLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.GenLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.GenLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GenLyo.Size = New System.Drawing.Size(172, 138)
        '
        'ColTog
        '
        Me.ColTog.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ColTog.AutoSize = True
        Me.ColTog.Location = New System.Drawing.Point(3, 3)
        Me.ColTog.Name = "ColTog"
        Me.ColTog.Size = New System.Drawing.Size(50, 17)
        Me.ColTog.Text = "Color"
        '
        'ThkTog
        '
        Me.ThkTog.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ThkTog.AutoSize = True
        Me.ThkTog.Location = New System.Drawing.Point(3, 118)
        Me.ThkTog.Name = "ThkTog"
        Me.ThkTog.Size = New System.Drawing.Size(75, 17)
        Me.ThkTog.Text = "Thickness"
        '
        'LwtTog
        '
        Me.LwtTog.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LwtTog.AutoSize = True
        Me.LwtTog.Location = New System.Drawing.Point(3, 95)
        Me.LwtTog.Name = "LwtTog"
        Me.LwtTog.Size = New System.Drawing.Size(77, 17)
        Me.LwtTog.Text = "Lineweight"
        '
        'LtsTog
        '
        Me.LtsTog.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LtsTog.AutoSize = True
        Me.LtsTog.Location = New System.Drawing.Point(3, 72)
        Me.LtsTog.Name = "LtsTog"
        Me.LtsTog.Size = New System.Drawing.Size(96, 17)
        Me.LtsTog.Text = "Linetype Scale"
        '
        'LtpTog
        '
        Me.LtpTog.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LtpTog.AutoSize = True
        Me.LtpTog.Location = New System.Drawing.Point(3, 49)
        Me.LtpTog.Name = "LtpTog"
        Me.LtpTog.Size = New System.Drawing.Size(66, 17)
        Me.LtpTog.Text = "Linetype"
        '
        'LayTog
        '
        Me.LayTog.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LayTog.AutoSize = True
        Me.LayTog.Location = New System.Drawing.Point(3, 26)
        Me.LayTog.Name = "LayTog"
        Me.LayTog.Size = New System.Drawing.Size(52, 17)
        Me.LayTog.Text = "Layer"
        '
        'ColStr
        '
        Me.ColStr.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ColStr.AutoSize = True
        Me.ColStr.Location = New System.Drawing.Point(105, 5)
        Me.ColStr.Margin = New System.Windows.Forms.Padding(3)
        Me.ColStr.Name = "ColStr"
        Me.ColStr.Size = New System.Drawing.Size(16, 13)
        Me.ColStr.Text = "..."
        '
        'LayStr
        '
        Me.LayStr.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LayStr.AutoSize = True
        Me.LayStr.Location = New System.Drawing.Point(105, 28)
        Me.LayStr.Margin = New System.Windows.Forms.Padding(3)
        Me.LayStr.Name = "LayStr"
        Me.LayStr.Size = New System.Drawing.Size(16, 13)
        Me.LayStr.Text = "..."
        '
        'LtpStr
        '
        Me.LtpStr.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LtpStr.AutoSize = True
        Me.LtpStr.Location = New System.Drawing.Point(105, 51)
        Me.LtpStr.Margin = New System.Windows.Forms.Padding(3)
        Me.LtpStr.Name = "LtpStr"
        Me.LtpStr.Size = New System.Drawing.Size(16, 13)
        Me.LtpStr.Text = "..."
        '
        'LtsStr
        '
        Me.LtsStr.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LtsStr.AutoSize = True
        Me.LtsStr.Location = New System.Drawing.Point(105, 74)
        Me.LtsStr.Margin = New System.Windows.Forms.Padding(3)
        Me.LtsStr.Name = "LtsStr"
        Me.LtsStr.Size = New System.Drawing.Size(16, 13)
        Me.LtsStr.Text = "..."
        '
        'LwtStr
        '
        Me.LwtStr.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LwtStr.AutoSize = True
        Me.LwtStr.Location = New System.Drawing.Point(105, 97)
        Me.LwtStr.Margin = New System.Windows.Forms.Padding(3)
        Me.LwtStr.Name = "LwtStr"
        Me.LwtStr.Size = New System.Drawing.Size(16, 13)
        Me.LwtStr.Text = "..."
        '
        'ThkStr
        '
        Me.ThkStr.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ThkStr.AutoSize = True
        Me.ThkStr.Location = New System.Drawing.Point(105, 120)
        Me.ThkStr.Margin = New System.Windows.Forms.Padding(3)
        Me.ThkStr.Name = "ThkStr"
        Me.ThkStr.Size = New System.Drawing.Size(16, 13)
        Me.ThkStr.Text = "..."
        '
        'SrcLab
        '
        Me.SrcLab.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SrcLab.AutoSize = True
        Me.FrmLyo.SetColumnSpan(Me.SrcLab, 2)
        Me.SrcLab.Location = New System.Drawing.Point(3, 3)
        Me.SrcLab.Margin = New System.Windows.Forms.Padding(3)
        Me.SrcLab.Name = "SrcLab"
        Me.SrcLab.Size = New System.Drawing.Size(41, 13)
        Me.SrcLab.Text = "Source"
        '
        'BtnLyo
        '
        Me.BtnLyo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BtnLyo.ColumnCount = 3
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 3)
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.BtnLyo.Controls.Add(Me.Accept, 0, 0)
        Me.BtnLyo.Controls.Add(Me.Cancel, 1, 0)
        Me.BtnLyo.Controls.Add(Me.ShoHlp, 2, 0)
        Me.BtnLyo.Location = New System.Drawing.Point(13, 408)
        Me.BtnLyo.Name = "BtnLyo"
        Me.BtnLyo.RowCount = 1
        Me.BtnLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BtnLyo.Size = New System.Drawing.Size(168, 27)
        '
        'Accept
        '
        Me.Accept.AutoSize = True
        Me.Accept.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Accept.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Accept.Enabled = False
        Me.Accept.Location = New System.Drawing.Point(3, 2)
        Me.Accept.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(50, 23)
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.AutoSize = True
        Me.Cancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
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
        Me.ShoHlp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ShoHlp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShoHlp.Location = New System.Drawing.Point(115, 2)
        Me.ShoHlp.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Size = New System.Drawing.Size(50, 23)
        Me.ShoHlp.Text = "Help"
        '
        'GenTog
        '
        Me.GenTog.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GenTog.AutoSize = True
        Me.FrmLyo.SetColumnSpan(Me.GenTog, 2)
        Me.GenTog.Location = New System.Drawing.Point(3, 51)
        Me.GenTog.Name = "GenTog"
        Me.GenTog.Size = New System.Drawing.Size(63, 17)
        Me.GenTog.Text = "General"
        '
        'ObjAcquireProps
        '
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(200, 218)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ObjAcquireProps"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Object Acquire Properties"
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.BlkLyo.ResumeLayout(False)
        Me.BlkLyo.PerformLayout()
        Me.GenLyo.ResumeLayout(False)
        Me.GenLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SrcSel As Button
    Friend WithEvents TooTip As ToolTip
    Friend WithEvents FrmLyo As TableLayoutPanel
    Friend WithEvents LayTog As CheckBox
    Friend WithEvents ColTog As CheckBox
    Friend WithEvents BtnLyo As TableLayoutPanel
    Public WithEvents Accept As Button
    Public WithEvents Cancel As Button
    Public WithEvents ShoHlp As Button
    Friend WithEvents SrcLab As Label
    Friend WithEvents LtpTog As CheckBox
    Friend WithEvents LtsTog As CheckBox
    Friend WithEvents LwtTog As CheckBox
    Friend WithEvents ThkTog As CheckBox
    Friend WithEvents GenTog As CheckBox
    Friend WithEvents GenLyo As TableLayoutPanel
    Friend WithEvents BlkLyo As TableLayoutPanel
    Friend WithEvents AttCol As CheckBox
    Friend WithEvents BlkRot As CheckBox
    Friend WithEvents BlkScl As CheckBox
    Friend WithEvents AttPos As CheckBox
    Friend WithEvents BlkTog As CheckBox
    Friend WithEvents SrcTyp As Label
    Friend WithEvents AttRot As CheckBox
    Friend WithEvents AttStr As CheckBox
    Friend WithEvents AttJus As CheckBox
    Friend WithEvents ColStr As Label
    Friend WithEvents LayStr As Label
    Friend WithEvents LtpStr As Label
    Friend WithEvents LtsStr As Label
    Friend WithEvents LwtStr As Label
    Friend WithEvents ThkStr As Label
End Class
