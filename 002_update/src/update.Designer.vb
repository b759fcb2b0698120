<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class update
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(update))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ImgLst = New System.Windows.Forms.ImageList(Me.components)
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.PrcFrm = New System.Windows.Forms.GroupBox()
        Me.PrcLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.SelNon = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.WrkGrd = New System.Windows.Forms.DataGridView()
        Me.PrcCol = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.FilCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ResCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SrcFil = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TarFil = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SrcHlp = New System.Windows.Forms.Button()
        Me.SrcLoc = New System.Windows.Forms.TextBox()
        Me.LabSrc = New System.Windows.Forms.Label()
        Me.ActLab = New System.Windows.Forms.Label()
        Me.StartStop = New System.Windows.Forms.Button()
        Me.OvrLab = New System.Windows.Forms.Label()
        Me.CurLab = New System.Windows.Forms.Label()
        Me.OvrBar = New System.Windows.Forms.ProgressBar()
        Me.CurBar = New System.Windows.Forms.ProgressBar()
        Me.ActFil = New System.Windows.Forms.TextBox()
        Me.WebSel = New System.Windows.Forms.Button()
        Me.GetZip = New System.Windows.Forms.Button()
        Me.LocSel = New System.Windows.Forms.Button()
        Me.SelAll = New System.Windows.Forms.Button()
        Me.TooTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.StaBar = New System.Windows.Forms.StatusStrip()
        Me.StaLab = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FrmLyo.SuspendLayout()
        Me.PrcFrm.SuspendLayout()
        Me.PrcLyo.SuspendLayout()
        CType(Me.WrkGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StaBar.SuspendLayout()
        Me.SuspendLayout()
        'ImgLst
        Me.ImgLst.ImageStream = CType(resources.GetObject("ImgLst.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLst.TransparentColor = System.Drawing.Color.White
        Me.ImgLst.Images.SetKeyName(0, "FolCls")
        Me.ImgLst.Images.SetKeyName(1, "FolInt")
        Me.ImgLst.Images.SetKeyName(2, "FolZip")
        Me.ImgLst.Images.SetKeyName(3, "check1")
        Me.ImgLst.Images.SetKeyName(4, "check0")
        'FrmLyo
        Me.FrmLyo.ColumnCount = 1
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(Me.PrcFrm, 0, 0)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(3, 3)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 1
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 463.0!))
        Me.FrmLyo.Size = New System.Drawing.Size(357, 463)
        Me.FrmLyo.TabIndex = 14
        'PrcFrm
        Me.PrcFrm.AutoSize = True
        Me.PrcFrm.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PrcFrm.BackColor = System.Drawing.SystemColors.Control
        Me.PrcFrm.Controls.Add(Me.PrcLyo)
        Me.PrcFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrcFrm.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.PrcFrm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PrcFrm.Location = New System.Drawing.Point(3, 3)
        Me.PrcFrm.Name = "PrcFrm"
        Me.PrcFrm.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PrcFrm.Size = New System.Drawing.Size(351, 457)
        Me.PrcFrm.TabIndex = 99
        Me.PrcFrm.TabStop = False
        Me.PrcFrm.Text = "Process"
        'PrcLyo
        Me.PrcLyo.AutoSize = True
        Me.PrcLyo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PrcLyo.ColumnCount = 6
        Me.PrcLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrcLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrcLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrcLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrcLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrcLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrcLyo.Controls.Add(Me.SelNon, 0, 4)
        Me.PrcLyo.Controls.Add(Me.Label1, 0, 2)
        Me.PrcLyo.Controls.Add(Me.WrkGrd, 1, 2)
        Me.PrcLyo.Controls.Add(Me.SrcHlp, 5, 0)
        Me.PrcLyo.Controls.Add(Me.SrcLoc, 1, 0)
        Me.PrcLyo.Controls.Add(Me.LabSrc, 0, 0)
        Me.PrcLyo.Controls.Add(Me.ActLab, 0, 1)
        Me.PrcLyo.Controls.Add(Me.StartStop, 2, 1)
        Me.PrcLyo.Controls.Add(Me.OvrLab, 0, 7)
        Me.PrcLyo.Controls.Add(Me.CurLab, 0, 6)
        Me.PrcLyo.Controls.Add(Me.OvrBar, 1, 7)
        Me.PrcLyo.Controls.Add(Me.CurBar, 1, 6)
        Me.PrcLyo.Controls.Add(Me.ActFil, 1, 1)
        Me.PrcLyo.Controls.Add(Me.WebSel, 2, 0)
        Me.PrcLyo.Controls.Add(Me.GetZip, 4, 0)
        Me.PrcLyo.Controls.Add(Me.LocSel, 3, 0)
        Me.PrcLyo.Controls.Add(Me.SelAll, 0, 3)
        Me.PrcLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrcLyo.Location = New System.Drawing.Point(3, 16)
        Me.PrcLyo.Name = "PrcLyo"
        Me.PrcLyo.RowCount = 8
        Me.PrcLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrcLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrcLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.PrcLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrcLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrcLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrcLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrcLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrcLyo.Size = New System.Drawing.Size(345, 438)
        Me.PrcLyo.TabIndex = 13
        'SelNon
        Me.SelNon.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.SelNon.AutoSize = True
        Me.SelNon.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.SelNon.BackColor = System.Drawing.SystemColors.Control
        Me.SelNon.Cursor = System.Windows.Forms.Cursors.Default
        Me.SelNon.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SelNon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.SelNon.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SelNon.ImageIndex = 4
        Me.SelNon.ImageList = Me.ImgLst
        Me.SelNon.Location = New System.Drawing.Point(23, 104)
        Me.SelNon.Margin = New System.Windows.Forms.Padding(2)
        Me.SelNon.Name = "SelNon"
        Me.SelNon.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SelNon.Size = New System.Drawing.Size(22, 22)
        Me.SelNon.TabIndex = 103
        Me.SelNon.TabStop = False
        Me.SelNon.UseVisualStyleBackColor = True
        'Label1
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(16, 56)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(31, 13)
        Me.Label1.TabIndex = 102
        Me.Label1.Text = "Files:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'WrkGrd
        Me.WrkGrd.AllowUserToAddRows = False
        Me.WrkGrd.AllowUserToDeleteRows = False
        Me.WrkGrd.AllowUserToOrderColumns = True
        Me.WrkGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.WrkGrd.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.WrkGrd.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.WrkGrd.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.WrkGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.WrkGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PrcCol, Me.FilCol, Me.ResCol, Me.SrcFil, Me.TarFil})
        Me.PrcLyo.SetColumnSpan(Me.WrkGrd, 5)
        Me.WrkGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WrkGrd.Location = New System.Drawing.Point(50, 53)
        Me.WrkGrd.Name = "WrkGrd"
        Me.WrkGrd.RowHeadersVisible = False
        Me.PrcLyo.SetRowSpan(Me.WrkGrd, 4)
        Me.WrkGrd.RowTemplate.Height = 18
        Me.WrkGrd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.WrkGrd.Size = New System.Drawing.Size(292, 346)
        Me.WrkGrd.TabIndex = 99
        Me.WrkGrd.TabStop = False
        'PrcCol
        Me.PrcCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.PrcCol.HeaderText = "*"
        Me.PrcCol.MinimumWidth = 3
        Me.PrcCol.Name = "PrcCol"
        Me.PrcCol.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PrcCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.PrcCol.Width = 21
        'FilCol
        Me.FilCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.FilCol.HeaderText = "File"
        Me.FilCol.Name = "FilCol"
        Me.FilCol.ReadOnly = True
        Me.FilCol.Width = 48
        'ResCol
        Me.ResCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.ResCol.DefaultCellStyle = DataGridViewCellStyle2
        Me.ResCol.HeaderText = "Results"
        Me.ResCol.Name = "ResCol"
        Me.ResCol.ReadOnly = True
        'SrcFil
        Me.SrcFil.HeaderText = "SrcFil"
        Me.SrcFil.Name = "SrcFil"
        Me.SrcFil.ReadOnly = True
        Me.SrcFil.Visible = False
        Me.SrcFil.Width = 58
        'TarFil
        Me.TarFil.HeaderText = "TarFil"
        Me.TarFil.Name = "TarFil"
        Me.TarFil.ReadOnly = True
        Me.TarFil.Visible = False
        Me.TarFil.Width = 58
        'SrcHlp
        Me.SrcHlp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SrcHlp.ImageKey = "(none)"
        Me.SrcHlp.ImageList = Me.ImgLst
        Me.SrcHlp.Location = New System.Drawing.Point(321, 1)
        Me.SrcHlp.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.SrcHlp.Name = "SrcHlp"
        Me.PrcLyo.SetRowSpan(Me.SrcHlp, 2)
        Me.SrcHlp.Size = New System.Drawing.Size(21, 48)
        Me.SrcHlp.TabIndex = 101
        Me.SrcHlp.TabStop = False
        Me.SrcHlp.Text = "?"
        Me.SrcHlp.UseVisualStyleBackColor = True
        'SrcLoc
        Me.SrcLoc.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SrcLoc.BackColor = System.Drawing.SystemColors.Control
        Me.SrcLoc.Location = New System.Drawing.Point(50, 1)
        Me.SrcLoc.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.SrcLoc.Name = "SrcLoc"
        Me.SrcLoc.ReadOnly = True
        Me.SrcLoc.Size = New System.Drawing.Size(196, 20)
        Me.SrcLoc.TabIndex = 99
        Me.SrcLoc.TabStop = False
        Me.SrcLoc.Text = "..."
        Me.TooTip.SetToolTip(Me.SrcLoc, "The source location containing the updates.")
        'LabSrc
        Me.LabSrc.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabSrc.AutoSize = True
        Me.LabSrc.BackColor = System.Drawing.SystemColors.Control
        Me.LabSrc.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabSrc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.LabSrc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabSrc.Location = New System.Drawing.Point(3, 5)
        Me.LabSrc.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LabSrc.Name = "LabSrc"
        Me.LabSrc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabSrc.Size = New System.Drawing.Size(44, 13)
        Me.LabSrc.TabIndex = 99
        Me.LabSrc.Text = "Source:"
        Me.LabSrc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'ActLab
        Me.ActLab.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ActLab.AutoSize = True
        Me.ActLab.BackColor = System.Drawing.SystemColors.Control
        Me.ActLab.Cursor = System.Windows.Forms.Cursors.Default
        Me.ActLab.Enabled = False
        Me.ActLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.ActLab.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ActLab.Location = New System.Drawing.Point(7, 30)
        Me.ActLab.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ActLab.Name = "ActLab"
        Me.ActLab.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ActLab.Size = New System.Drawing.Size(40, 13)
        Me.ActLab.TabIndex = 99
        Me.ActLab.Text = "Active:"
        Me.ActLab.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'StartStop
        Me.StartStop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.StartStop.AutoSize = True
        Me.StartStop.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.StartStop.BackColor = System.Drawing.SystemColors.Control
        Me.PrcLyo.SetColumnSpan(Me.StartStop, 3)
        Me.StartStop.Cursor = System.Windows.Forms.Cursors.Default
        Me.StartStop.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.StartStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.StartStop.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StartStop.Location = New System.Drawing.Point(251, 25)
        Me.StartStop.Margin = New System.Windows.Forms.Padding(2)
        Me.StartStop.Name = "StartStop"
        Me.StartStop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartStop.Size = New System.Drawing.Size(65, 23)
        Me.StartStop.TabIndex = 99
        Me.StartStop.TabStop = False
        Me.StartStop.Text = "Start"
        Me.StartStop.UseVisualStyleBackColor = True
        'OvrLab
        Me.OvrLab.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.OvrLab.AutoSize = True
        Me.OvrLab.BackColor = System.Drawing.SystemColors.Control
        Me.OvrLab.Cursor = System.Windows.Forms.Cursors.Default
        Me.OvrLab.Enabled = False
        Me.OvrLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.OvrLab.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OvrLab.Location = New System.Drawing.Point(4, 422)
        Me.OvrLab.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.OvrLab.Name = "OvrLab"
        Me.OvrLab.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OvrLab.Size = New System.Drawing.Size(43, 13)
        Me.OvrLab.TabIndex = 99
        Me.OvrLab.Text = "Overall:"
        Me.OvrLab.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'CurLab
        Me.CurLab.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.CurLab.AutoSize = True
        Me.CurLab.BackColor = System.Drawing.SystemColors.Control
        Me.CurLab.Cursor = System.Windows.Forms.Cursors.Default
        Me.CurLab.Enabled = False
        Me.CurLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.CurLab.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CurLab.Location = New System.Drawing.Point(3, 404)
        Me.CurLab.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.CurLab.Name = "CurLab"
        Me.CurLab.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CurLab.Size = New System.Drawing.Size(44, 13)
        Me.CurLab.TabIndex = 99
        Me.CurLab.Text = "Current:"
        Me.CurLab.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'OvrBar
        Me.OvrBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrcLyo.SetColumnSpan(Me.OvrBar, 5)
        Me.OvrBar.Enabled = False
        Me.OvrBar.Location = New System.Drawing.Point(50, 423)
        Me.OvrBar.Name = "OvrBar"
        Me.OvrBar.Size = New System.Drawing.Size(292, 12)
        Me.OvrBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.OvrBar.TabIndex = 99
        'CurBar
        Me.CurBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrcLyo.SetColumnSpan(Me.CurBar, 5)
        Me.CurBar.Enabled = False
        Me.CurBar.Location = New System.Drawing.Point(50, 405)
        Me.CurBar.Name = "CurBar"
        Me.CurBar.Size = New System.Drawing.Size(292, 12)
        Me.CurBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.CurBar.TabIndex = 99
        'ActFil
        Me.ActFil.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActFil.BackColor = System.Drawing.SystemColors.Control
        Me.ActFil.Enabled = False
        Me.ActFil.Location = New System.Drawing.Point(50, 26)
        Me.ActFil.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.ActFil.Name = "ActFil"
        Me.ActFil.ReadOnly = True
        Me.ActFil.Size = New System.Drawing.Size(196, 20)
        Me.ActFil.TabIndex = 99
        Me.ActFil.TabStop = False
        Me.TooTip.SetToolTip(Me.ActFil, "The file currently being processed.")
        'WebSel
        Me.WebSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.WebSel.ImageKey = "FolInt"
        Me.WebSel.ImageList = Me.ImgLst
        Me.WebSel.Location = New System.Drawing.Point(250, 1)
        Me.WebSel.Margin = New System.Windows.Forms.Padding(1)
        Me.WebSel.Name = "WebSel"
        Me.WebSel.Size = New System.Drawing.Size(21, 21)
        Me.WebSel.TabIndex = 99
        Me.WebSel.TabStop = False
        Me.TooTip.SetToolTip(Me.WebSel, "Specify the AlreMex server as the source.")
        Me.WebSel.UseVisualStyleBackColor = True
        'GetZip
        Me.GetZip.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GetZip.ImageKey = "FolZip"
        Me.GetZip.ImageList = Me.ImgLst
        Me.GetZip.Location = New System.Drawing.Point(296, 1)
        Me.GetZip.Margin = New System.Windows.Forms.Padding(1)
        Me.GetZip.Name = "GetZip"
        Me.GetZip.Size = New System.Drawing.Size(21, 21)
        Me.GetZip.TabIndex = 99
        Me.GetZip.TabStop = False
        Me.TooTip.SetToolTip(Me.GetZip, "Download a ZIP file to extract for a local update source.")
        Me.GetZip.UseVisualStyleBackColor = True
        'LocSel
        Me.LocSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.LocSel.ImageKey = "FolCls"
        Me.LocSel.ImageList = Me.ImgLst
        Me.LocSel.Location = New System.Drawing.Point(273, 1)
        Me.LocSel.Margin = New System.Windows.Forms.Padding(1)
        Me.LocSel.Name = "LocSel"
        Me.LocSel.Size = New System.Drawing.Size(21, 21)
        Me.LocSel.TabIndex = 99
        Me.LocSel.TabStop = False
        Me.TooTip.SetToolTip(Me.LocSel, "Select an update source folder on your computer or network.")
        Me.LocSel.UseVisualStyleBackColor = True
        'SelAll
        Me.SelAll.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.SelAll.AutoSize = True
        Me.SelAll.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.SelAll.BackColor = System.Drawing.SystemColors.Control
        Me.SelAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.SelAll.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SelAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.SelAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SelAll.ImageIndex = 3
        Me.SelAll.ImageList = Me.ImgLst
        Me.SelAll.Location = New System.Drawing.Point(23, 78)
        Me.SelAll.Margin = New System.Windows.Forms.Padding(2)
        Me.SelAll.Name = "SelAll"
        Me.SelAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SelAll.Size = New System.Drawing.Size(22, 22)
        Me.SelAll.TabIndex = 99
        Me.SelAll.TabStop = False
        Me.TooTip.SetToolTip(Me.SelAll, "Select All")
        Me.SelAll.UseVisualStyleBackColor = True
        'StaBar
        Me.StaBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StaLab})
        Me.StaBar.Location = New System.Drawing.Point(3, 466)
        Me.StaBar.Name = "StaBar"
        Me.StaBar.ShowItemToolTips = True
        Me.StaBar.Size = New System.Drawing.Size(357, 22)
        Me.StaBar.SizingGrip = False
        Me.StaBar.TabIndex = 15
        'StaLab
        Me.StaLab.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StaLab.Name = "StaLab"
        Me.StaLab.Size = New System.Drawing.Size(319, 17)
        Me.StaLab.Text = "AlreMex Forums (Product Revisions && Additions) Click Here"
        Me.StaLab.ToolTipText = "Click to visit the AlreMex forums"
        'update
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(363, 491)
        Me.Controls.Add(Me.FrmLyo)
        Me.Controls.Add(Me.StaBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(375, 425)
        Me.Name = "update"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AlreMex Check for Updates"
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.PrcFrm.ResumeLayout(False)
        Me.PrcFrm.PerformLayout()
        Me.PrcLyo.ResumeLayout(False)
        Me.PrcLyo.PerformLayout()
        CType(Me.WrkGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StaBar.ResumeLayout(False)
        Me.StaBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TooTip As System.Windows.Forms.ToolTip
    Friend WithEvents StaBar As System.Windows.Forms.StatusStrip
    Friend WithEvents StaLab As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ImgLst As System.Windows.Forms.ImageList
    Public WithEvents PrcFrm As System.Windows.Forms.GroupBox
    Friend WithEvents PrcLyo As System.Windows.Forms.TableLayoutPanel
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents WrkGrd As System.Windows.Forms.DataGridView
    Friend WithEvents SrcHlp As System.Windows.Forms.Button
    Friend WithEvents SrcLoc As System.Windows.Forms.TextBox
    Public WithEvents LabSrc As System.Windows.Forms.Label
    Public WithEvents ActLab As System.Windows.Forms.Label
    Public WithEvents StartStop As System.Windows.Forms.Button
    Public WithEvents OvrLab As System.Windows.Forms.Label
    Public WithEvents CurLab As System.Windows.Forms.Label
    Friend WithEvents OvrBar As System.Windows.Forms.ProgressBar
    Friend WithEvents CurBar As System.Windows.Forms.ProgressBar
    Friend WithEvents ActFil As System.Windows.Forms.TextBox
    Friend WithEvents WebSel As System.Windows.Forms.Button
    Friend WithEvents GetZip As System.Windows.Forms.Button
    Friend WithEvents LocSel As System.Windows.Forms.Button
    Public WithEvents SelAll As System.Windows.Forms.Button
    Public WithEvents SelNon As System.Windows.Forms.Button
    Friend WithEvents PrcCol As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents FilCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ResCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SrcFil As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TarFil As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
