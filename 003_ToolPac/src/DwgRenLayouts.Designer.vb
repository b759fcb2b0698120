Option Explicit On
Option Infer Off
Option Strict On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DwgRenLayouts
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.BtnLyo = New System.Windows.Forms.TableLayoutPanel()
    Me.Accept = New System.Windows.Forms.Button()
    Me.Cancel = New System.Windows.Forms.Button()
    Me.ShoHlp = New System.Windows.Forms.Button()
    Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
    Me.PrmFrm = New System.Windows.Forms.GroupBox()
    Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
    Me.BlkLst = New System.Windows.Forms.ComboBox()
    Me.AttLst = New System.Windows.Forms.ComboBox()
    Me.ScnDwg = New System.Windows.Forms.Button()
    Me.BlkLbl = New System.Windows.Forms.Label()
    Me.AttLbl = New System.Windows.Forms.Label()
    Me.PreDat = New System.Windows.Forms.CheckBox()
    Me.CreLog = New System.Windows.Forms.CheckBox()
    Me.DwgVer = New System.Windows.Forms.ComboBox()
    Me.DwgLab = New System.Windows.Forms.Label()
    Me.DwgBak = New System.Windows.Forms.CheckBox()
    Me.PreLbl = New System.Windows.Forms.Label()
    Me.PreTxt = New System.Windows.Forms.TextBox()
    Me.SufLbl = New System.Windows.Forms.Label()
    Me.SufTxt = New System.Windows.Forms.TextBox()
    Me.DwgLst = New ToolPac.CtlDwgProc()
    Me.BtnLyo.SuspendLayout()
    Me.FrmLyo.SuspendLayout()
    Me.PrmFrm.SuspendLayout()
    Me.PrmLyo.SuspendLayout()
    Me.SuspendLayout()
    '
    'BtnLyo
    '
    Me.BtnLyo.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.BtnLyo.ColumnCount = 3
    Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
    Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
    Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
    Me.BtnLyo.Controls.Add(Me.Accept, 0, 0)
    Me.BtnLyo.Controls.Add(Me.Cancel, 1, 0)
    Me.BtnLyo.Controls.Add(Me.ShoHlp, 2, 0)
    Me.BtnLyo.Location = New System.Drawing.Point(135, 348)
    Me.BtnLyo.Name = "BtnLyo"
    Me.BtnLyo.RowCount = 1
    Me.BtnLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.BtnLyo.Size = New System.Drawing.Size(232, 32)
    Me.BtnLyo.TabIndex = 2
    '
    'Accept
    '
    Me.Accept.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Accept.BackColor = System.Drawing.SystemColors.Control
    Me.Accept.Location = New System.Drawing.Point(3, 3)
    Me.Accept.Name = "Accept"
    Me.Accept.Size = New System.Drawing.Size(71, 26)
    Me.Accept.TabIndex = 2
    Me.Accept.Text = "OK"
    '
    'Cancel
    '
    Me.Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Cancel.BackColor = System.Drawing.SystemColors.Control
    Me.Cancel.Location = New System.Drawing.Point(80, 3)
    Me.Cancel.Name = "Cancel"
    Me.Cancel.Size = New System.Drawing.Size(71, 26)
    Me.Cancel.TabIndex = 3
    Me.Cancel.Text = "Cancel"
    '
    'ShoHlp
    '
    Me.ShoHlp.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ShoHlp.BackColor = System.Drawing.SystemColors.Control
    Me.ShoHlp.Location = New System.Drawing.Point(157, 3)
    Me.ShoHlp.Name = "ShoHlp"
    Me.ShoHlp.Size = New System.Drawing.Size(72, 26)
    Me.ShoHlp.TabIndex = 4
    Me.ShoHlp.Text = "Help"
    '
    'FrmLyo
    '
    Me.FrmLyo.AutoSize = True
    Me.FrmLyo.ColumnCount = 1
    Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.FrmLyo.Controls.Add(Me.DwgLst, 0, 0)
    Me.FrmLyo.Controls.Add(Me.PrmFrm, 0, 1)
    Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 2)
    Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
    Me.FrmLyo.Location = New System.Drawing.Point(3, 3)
    Me.FrmLyo.Name = "FrmLyo"
    Me.FrmLyo.RowCount = 3
    Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.FrmLyo.Size = New System.Drawing.Size(503, 383)
    Me.FrmLyo.TabIndex = 0
    '
    'PrmFrm
    '
    Me.PrmFrm.AutoSize = True
    Me.PrmFrm.Controls.Add(Me.PrmLyo)
    Me.PrmFrm.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PrmFrm.Location = New System.Drawing.Point(3, 215)
    Me.PrmFrm.Name = "PrmFrm"
    Me.PrmFrm.Size = New System.Drawing.Size(497, 127)
    Me.PrmFrm.TabIndex = 1
    Me.PrmFrm.TabStop = False
    Me.PrmFrm.Text = "Parameters"
    '
    'PrmLyo
    '
    Me.PrmLyo.AutoSize = True
    Me.PrmLyo.ColumnCount = 5
    Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.PrmLyo.Controls.Add(Me.BlkLst, 1, 0)
    Me.PrmLyo.Controls.Add(Me.AttLst, 3, 0)
    Me.PrmLyo.Controls.Add(Me.ScnDwg, 4, 0)
    Me.PrmLyo.Controls.Add(Me.BlkLbl, 0, 0)
    Me.PrmLyo.Controls.Add(Me.AttLbl, 2, 0)
    Me.PrmLyo.Controls.Add(Me.PreDat, 1, 2)
    Me.PrmLyo.Controls.Add(Me.CreLog, 1, 3)
    Me.PrmLyo.Controls.Add(Me.DwgBak, 1, 1)
    Me.PrmLyo.Controls.Add(Me.DwgLab, 2, 3)
    Me.PrmLyo.Controls.Add(Me.DwgVer, 3, 3)
    Me.PrmLyo.Controls.Add(Me.PreLbl, 2, 1)
    Me.PrmLyo.Controls.Add(Me.PreTxt, 3, 1)
    Me.PrmLyo.Controls.Add(Me.SufLbl, 2, 2)
    Me.PrmLyo.Controls.Add(Me.SufTxt, 3, 2)
    Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PrmLyo.Location = New System.Drawing.Point(3, 16)
    Me.PrmLyo.Name = "PrmLyo"
    Me.PrmLyo.RowCount = 4
    Me.PrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.PrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.PrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.PrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.PrmLyo.Size = New System.Drawing.Size(491, 108)
    Me.PrmLyo.TabIndex = 0
    '
    'BlkLst
    '
    Me.BlkLst.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.BlkLst.FormattingEnabled = True
    Me.BlkLst.Location = New System.Drawing.Point(43, 4)
    Me.BlkLst.Name = "BlkLst"
    Me.BlkLst.Size = New System.Drawing.Size(150, 21)
    Me.BlkLst.Sorted = True
    Me.BlkLst.TabIndex = 1
    '
    'AttLst
    '
    Me.AttLst.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.AttLst.FormattingEnabled = True
    Me.AttLst.Location = New System.Drawing.Point(252, 4)
    Me.AttLst.Name = "AttLst"
    Me.AttLst.Size = New System.Drawing.Size(150, 21)
    Me.AttLst.Sorted = True
    Me.AttLst.TabIndex = 2
    '
    'ScnDwg
    '
    Me.ScnDwg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.ScnDwg.AutoSize = True
    Me.ScnDwg.Location = New System.Drawing.Point(408, 3)
    Me.ScnDwg.Name = "ScnDwg"
    Me.ScnDwg.Size = New System.Drawing.Size(80, 23)
    Me.ScnDwg.TabIndex = 3
    Me.ScnDwg.Text = "Scan Dwgs"
    '
    'BlkLbl
    '
    Me.BlkLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
    Me.BlkLbl.AutoSize = True
    Me.BlkLbl.Location = New System.Drawing.Point(3, 8)
    Me.BlkLbl.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.BlkLbl.Name = "BlkLbl"
    Me.BlkLbl.Size = New System.Drawing.Size(37, 13)
    Me.BlkLbl.TabIndex = 3
    Me.BlkLbl.Text = "Block:"
    '
    'AttLbl
    '
    Me.AttLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
    Me.AttLbl.AutoSize = True
    Me.AttLbl.Location = New System.Drawing.Point(200, 8)
    Me.AttLbl.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.AttLbl.Name = "AttLbl"
    Me.AttLbl.Size = New System.Drawing.Size(49, 13)
    Me.AttLbl.TabIndex = 4
    Me.AttLbl.Text = "Attribute:"
    '
    'PreDat
    '
    Me.PreDat.Anchor = System.Windows.Forms.AnchorStyles.Left
    Me.PreDat.AutoSize = True
    Me.PreDat.Location = New System.Drawing.Point(43, 59)
    Me.PreDat.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
    Me.PreDat.Name = "PreDat"
    Me.PreDat.Size = New System.Drawing.Size(141, 17)
    Me.PreDat.TabIndex = 6
    Me.PreDat.Text = "Preserve File Date/Time"
    '
    'CreLog
    '
    Me.CreLog.Anchor = System.Windows.Forms.AnchorStyles.Left
    Me.CreLog.AutoSize = True
    Me.CreLog.Location = New System.Drawing.Point(43, 86)
    Me.CreLog.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
    Me.CreLog.Name = "CreLog"
    Me.CreLog.Size = New System.Drawing.Size(108, 17)
    Me.CreLog.TabIndex = 8
    Me.CreLog.Text = "Create Log File(s)"
    '
    'DwgVer
    '
    Me.DwgVer.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.DwgVer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.DwgVer.FormattingEnabled = True
    Me.DwgVer.Location = New System.Drawing.Point(252, 84)
    Me.DwgVer.Name = "DwgVer"
    Me.DwgVer.Size = New System.Drawing.Size(150, 21)
    Me.DwgVer.TabIndex = 9
    '
    'DwgLab
    '
    Me.DwgLab.Anchor = System.Windows.Forms.AnchorStyles.Right
    Me.DwgLab.AutoSize = True
    Me.DwgLab.Location = New System.Drawing.Point(199, 88)
    Me.DwgLab.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.DwgLab.Name = "DwgLab"
    Me.DwgLab.Size = New System.Drawing.Size(50, 13)
    Me.DwgLab.TabIndex = 8
    Me.DwgLab.Text = "Save As:"
    Me.DwgLab.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'DwgBak
    '
    Me.DwgBak.Anchor = System.Windows.Forms.AnchorStyles.Left
    Me.DwgBak.AutoSize = True
    Me.DwgBak.Location = New System.Drawing.Point(43, 33)
    Me.DwgBak.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
    Me.DwgBak.Name = "DwgBak"
    Me.DwgBak.Size = New System.Drawing.Size(144, 17)
    Me.DwgBak.TabIndex = 4
    Me.DwgBak.Text = "Backup Existing Drawing"
    '
    'PreLbl
    '
    Me.PreLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
    Me.PreLbl.AutoSize = True
    Me.PreLbl.Location = New System.Drawing.Point(213, 35)
    Me.PreLbl.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.PreLbl.Name = "PreLbl"
    Me.PreLbl.Size = New System.Drawing.Size(36, 13)
    Me.PreLbl.TabIndex = 10
    Me.PreLbl.Text = "Prefix:"
    '
    'PreTxt
    '
    Me.PreTxt.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.PreTxt.Location = New System.Drawing.Point(252, 32)
    Me.PreTxt.Name = "PreTxt"
    Me.PreTxt.Size = New System.Drawing.Size(150, 20)
    Me.PreTxt.TabIndex = 5
    '
    'SufLbl
    '
    Me.SufLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
    Me.SufLbl.AutoSize = True
    Me.SufLbl.Location = New System.Drawing.Point(213, 61)
    Me.SufLbl.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.SufLbl.Name = "SufLbl"
    Me.SufLbl.Size = New System.Drawing.Size(36, 13)
    Me.SufLbl.TabIndex = 12
    Me.SufLbl.Text = "Suffix:"
    '
    'SufTxt
    '
    Me.SufTxt.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.SufTxt.Location = New System.Drawing.Point(252, 58)
    Me.SufTxt.Name = "SufTxt"
    Me.SufTxt.Size = New System.Drawing.Size(150, 20)
    Me.SufTxt.TabIndex = 7
    '
    'DwgLst
    '
    Me.DwgLst.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.DwgLst.AutoSize = True
    Me.DwgLst.Location = New System.Drawing.Point(3, 3)
    Me.DwgLst.Name = "DwgLst"
    Me.DwgLst.Size = New System.Drawing.Size(497, 206)
    Me.DwgLst.TabIndex = 0
    '
    'DwgRenLayouts
    '
    Me.ClientSize = New System.Drawing.Size(509, 386)
    Me.Controls.Add(Me.FrmLyo)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.MinimumSize = New System.Drawing.Size(525, 425)
    Me.Name = "DwgRenLayouts"
    Me.Padding = New System.Windows.Forms.Padding(3, 3, 3, 0)
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "ToolPac Layout Rename"
    Me.BtnLyo.ResumeLayout(False)
    Me.FrmLyo.ResumeLayout(False)
    Me.FrmLyo.PerformLayout()
    Me.PrmFrm.ResumeLayout(False)
    Me.PrmFrm.PerformLayout()
    Me.PrmLyo.ResumeLayout(False)
    Me.PrmLyo.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents BtnLyo As TableLayoutPanel
  Public WithEvents Accept As Button
  Public WithEvents Cancel As Button
  Public WithEvents ShoHlp As Button
  Friend WithEvents FrmLyo As TableLayoutPanel
  Friend WithEvents DwgLst As CtlDwgProc
  Friend WithEvents PrmFrm As GroupBox
  Friend WithEvents PrmLyo As TableLayoutPanel
  Friend WithEvents BlkLst As ComboBox
  Friend WithEvents AttLst As ComboBox
  Friend WithEvents ScnDwg As Button
  Friend WithEvents BlkLbl As Label
  Friend WithEvents AttLbl As Label
  Friend WithEvents DwgBak As CheckBox
  Friend WithEvents PreDat As CheckBox
  Friend WithEvents CreLog As CheckBox
  Friend WithEvents DwgVer As ComboBox
  Friend WithEvents DwgLab As Label
  Friend WithEvents PreLbl As Label
  Friend WithEvents PreTxt As TextBox
  Friend WithEvents SufLbl As Label
  Friend WithEvents SufTxt As TextBox
End Class
