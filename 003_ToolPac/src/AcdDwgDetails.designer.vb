<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AcdDwgDetails
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Me.Label2 = New Label()
        Me.Label3 = New Label()
        Me.Label4 = New Label()
        Me.Label5 = New Label()
        Me.FilTim = New Label()
        Me.FilVer = New Label()
        Me.FilSiz = New Label()
        Me.FilDat = New Label()
        Me.PreFrm = New GroupBox()
        Me.NopLbl = New Label()
        Me.PreImg = New PictureBox()
        Me.InfFrm = New GroupBox()
        Me.InfLyo = New TableLayoutPanel()
        Me.PrpTab = New TabControlX()
        Me.SumPag = New TabPage()
        Me.SumLyo = New TableLayoutPanel()
        Me.SumHyp = New TextBox()
        Me.SumCom = New TextBox()
        Me.SumKey = New TextBox()
        Me.SumAut = New TextBox()
        Me.SumSub = New TextBox()
        Me.Label6 = New Label()
        Me.Label1 = New Label()
        Me.SumTit = New TextBox()
        Me.Label7 = New Label()
        Me.Label8 = New Label()
        Me.Label9 = New Label()
        Me.Label10 = New Label()
        Me.TabPage2 = New TabPage()
        Me.StaLyo = New TableLayoutPanel()
        Me.StaTot = New TextBox()
        Me.StaRev = New TextBox()
        Me.StaLas = New TextBox()
        Me.StaMod = New TextBox()
        Me.Label11 = New Label()
        Me.Label12 = New Label()
        Me.StaCre = New TextBox()
        Me.Label13 = New Label()
        Me.Label14 = New Label()
        Me.Label15 = New Label()
        Me.CusPag = New TabPage()
        Me.PrcGrd = New DataGridView()
        Me.FilNam = New DataGridViewTextBoxColumn()
        Me.PrcRes = New DataGridViewTextBoxColumn()
        Me.PreFrm.SuspendLayout()
        Me.InfFrm.SuspendLayout()
        Me.InfLyo.SuspendLayout()
        Me.PrpTab.SuspendLayout()
        Me.SumPag.SuspendLayout()
        Me.SumLyo.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.StaLyo.SuspendLayout()
        Me.CusPag.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Anchor = AnchorStyles.Right
        Me.Label2.AutoSize = True
        Me.Label2.Location = New Point(0, 4)
        Me.Label2.Margin = New Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New Size(45, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Version:"
        Me.Label2.TextAlign = ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Anchor = AnchorStyles.Right
        Me.Label3.AutoSize = True
        Me.Label3.Location = New Point(15, 25)
        Me.Label3.Margin = New Padding(0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New Size(30, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Size:"
        Me.Label3.TextAlign = ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Anchor = AnchorStyles.Right
        Me.Label4.AutoSize = True
        Me.Label4.Location = New Point(12, 46)
        Me.Label4.Margin = New Padding(0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New Size(33, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Date:"
        Me.Label4.TextAlign = ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Anchor = AnchorStyles.Right
        Me.Label5.AutoSize = True
        Me.Label5.Location = New Point(12, 67)
        Me.Label5.Margin = New Padding(0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New Size(33, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Time:"
        Me.Label5.TextAlign = ContentAlignment.MiddleRight
        '
        'FilTim
        '
        Me.FilTim.Anchor = CType((AnchorStyles.Left Or AnchorStyles.Right), AnchorStyles)
        Me.FilTim.AutoSize = True
        Me.FilTim.Location = New Point(48, 67)
        Me.FilTim.Name = "FilTim"
        Me.FilTim.Size = New Size(202, 13)
        Me.FilTim.TabIndex = 0
        '
        'FilVer
        '
        Me.FilVer.Anchor = CType((AnchorStyles.Left Or AnchorStyles.Right), AnchorStyles)
        Me.FilVer.AutoSize = True
        Me.FilVer.Location = New Point(48, 4)
        Me.FilVer.Name = "FilVer"
        Me.FilVer.Size = New Size(202, 13)
        Me.FilVer.TabIndex = 4
        '
        'FilSiz
        '
        Me.FilSiz.Anchor = CType((AnchorStyles.Left Or AnchorStyles.Right), AnchorStyles)
        Me.FilSiz.AutoSize = True
        Me.FilSiz.Location = New Point(48, 25)
        Me.FilSiz.Name = "FilSiz"
        Me.FilSiz.Size = New Size(202, 13)
        Me.FilSiz.TabIndex = 3
        '
        'FilDat
        '
        Me.FilDat.Anchor = CType((AnchorStyles.Left Or AnchorStyles.Right), AnchorStyles)
        Me.FilDat.AutoSize = True
        Me.FilDat.Location = New Point(48, 46)
        Me.FilDat.Name = "FilDat"
        Me.FilDat.Size = New Size(202, 13)
        Me.FilDat.TabIndex = 2
        '
        'PreFrm
        '
        Me.PreFrm.Controls.Add(Me.NopLbl)
        Me.PreFrm.Controls.Add(Me.PreImg)
        Me.PreFrm.Location = New Point(6, 6)
        Me.PreFrm.Name = "PreFrm"
        Me.PreFrm.Size = New Size(259, 190)
        Me.PreFrm.TabIndex = 1
        Me.PreFrm.TabStop = False
        Me.PreFrm.Text = "Preview"
        '
        'NopLbl
        '
        Me.NopLbl.Anchor = AnchorStyles.None
        Me.NopLbl.Location = New Point(9, 87)
        Me.NopLbl.Margin = New Padding(0)
        Me.NopLbl.Name = "NopLbl"
        Me.NopLbl.Size = New Size(240, 22)
        Me.NopLbl.TabIndex = 0
        Me.NopLbl.Text = "No Preview Available"
        Me.NopLbl.TextAlign = ContentAlignment.MiddleCenter
        Me.NopLbl.Visible = False
        '
        'PreImg
        '
        Me.PreImg.BackColor = Color.White
        Me.PreImg.BorderStyle = BorderStyle.Fixed3D
        Me.PreImg.Location = New Point(9, 18)
        Me.PreImg.Name = "PreImg"
        Me.PreImg.Size = New Size(240, 160)
        Me.PreImg.TabIndex = 1
        Me.PreImg.TabStop = False
        '
        'InfFrm
        '
        Me.InfFrm.Controls.Add(Me.InfLyo)
        Me.InfFrm.Location = New Point(6, 202)
        Me.InfFrm.Name = "InfFrm"
        Me.InfFrm.Size = New Size(259, 104)
        Me.InfFrm.TabIndex = 2
        Me.InfFrm.TabStop = False
        Me.InfFrm.Text = "File Information"
        '
        'InfLyo
        '
        Me.InfLyo.AutoSize = True
        Me.InfLyo.ColumnCount = 2
        Me.InfLyo.ColumnStyles.Add(New ColumnStyle)
        Me.InfLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.InfLyo.Controls.Add(Me.FilTim, 1, 3)
        Me.InfLyo.Controls.Add(Me.Label5, 0, 3)
        Me.InfLyo.Controls.Add(Me.FilDat, 1, 2)
        Me.InfLyo.Controls.Add(Me.FilSiz, 1, 1)
        Me.InfLyo.Controls.Add(Me.FilVer, 1, 0)
        Me.InfLyo.Controls.Add(Me.Label4, 0, 2)
        Me.InfLyo.Controls.Add(Me.Label3, 0, 1)
        Me.InfLyo.Controls.Add(Me.Label2, 0, 0)
        Me.InfLyo.Dock = DockStyle.Fill
        Me.InfLyo.Location = New Point(3, 16)
        Me.InfLyo.Name = "InfLyo"
        Me.InfLyo.RowCount = 4
        Me.InfLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 25.0!))
        Me.InfLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 25.0!))
        Me.InfLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 25.0!))
        Me.InfLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 25.0!))
        Me.InfLyo.Size = New Size(253, 85)
        Me.InfLyo.TabIndex = 0
        '
        'PrpTab
        '
        Me.PrpTab.Controls.Add(Me.SumPag)
        Me.PrpTab.Controls.Add(Me.TabPage2)
        Me.PrpTab.Controls.Add(Me.CusPag)
        Me.PrpTab.Location = New Point(271, 6)
        Me.PrpTab.Name = "PrpTab"
        Me.PrpTab.SelectedIndex = 0
        Me.PrpTab.Size = New Size(325, 300)
        Me.PrpTab.TabIndex = 0
        '
        'SumPag
        '
        Me.SumPag.BackColor = SystemColors.Control
        Me.SumPag.Controls.Add(Me.SumLyo)
        Me.SumPag.Location = New Point(4, 25)
        Me.SumPag.Name = "SumPag"
        Me.SumPag.Padding = New Padding(3)
        Me.SumPag.Size = New Size(317, 271)
        Me.SumPag.TabIndex = 0
        Me.SumPag.Text = "Summary"
        '
        'SumLyo
        '
        Me.SumLyo.ColumnCount = 2
        Me.SumLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 102.0!))
        Me.SumLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.SumLyo.Controls.Add(Me.SumHyp, 1, 5)
        Me.SumLyo.Controls.Add(Me.SumCom, 1, 4)
        Me.SumLyo.Controls.Add(Me.SumKey, 1, 3)
        Me.SumLyo.Controls.Add(Me.SumAut, 1, 2)
        Me.SumLyo.Controls.Add(Me.SumSub, 1, 1)
        Me.SumLyo.Controls.Add(Me.Label6, 0, 1)
        Me.SumLyo.Controls.Add(Me.Label1, 0, 0)
        Me.SumLyo.Controls.Add(Me.SumTit, 1, 0)
        Me.SumLyo.Controls.Add(Me.Label7, 0, 2)
        Me.SumLyo.Controls.Add(Me.Label8, 0, 3)
        Me.SumLyo.Controls.Add(Me.Label9, 0, 4)
        Me.SumLyo.Controls.Add(Me.Label10, 0, 5)
        Me.SumLyo.Dock = DockStyle.Fill
        Me.SumLyo.Location = New Point(3, 3)
        Me.SumLyo.Name = "SumLyo"
        Me.SumLyo.RowCount = 6
        Me.SumLyo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0!))
        Me.SumLyo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0!))
        Me.SumLyo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0!))
        Me.SumLyo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0!))
        Me.SumLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.SumLyo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0!))
        Me.SumLyo.Size = New Size(311, 265)
        Me.SumLyo.TabIndex = 0
        '
        'SumHyp
        '
        Me.SumHyp.Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.SumHyp.Location = New Point(105, 244)
        Me.SumHyp.Name = "SumHyp"
        Me.SumHyp.Size = New Size(203, 20)
        Me.SumHyp.TabIndex = 0
        '
        'SumCom
        '
        Me.SumCom.Anchor = CType((((AnchorStyles.Top Or AnchorStyles.Bottom) _
            Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.SumCom.Location = New Point(105, 99)
        Me.SumCom.Multiline = True
        Me.SumCom.Name = "SumCom"
        Me.SumCom.Size = New Size(203, 139)
        Me.SumCom.TabIndex = 1
        '
        'SumKey
        '
        Me.SumKey.Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.SumKey.Location = New Point(105, 75)
        Me.SumKey.Name = "SumKey"
        Me.SumKey.Size = New Size(203, 20)
        Me.SumKey.TabIndex = 2
        '
        'SumAut
        '
        Me.SumAut.Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.SumAut.Location = New Point(105, 51)
        Me.SumAut.Name = "SumAut"
        Me.SumAut.Size = New Size(203, 20)
        Me.SumAut.TabIndex = 3
        '
        'SumSub
        '
        Me.SumSub.Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.SumSub.Location = New Point(105, 27)
        Me.SumSub.Name = "SumSub"
        Me.SumSub.Size = New Size(203, 20)
        Me.SumSub.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.Anchor = AnchorStyles.Right
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(56, 29)
        Me.Label6.Margin = New Padding(0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New Size(46, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Subject:"
        Me.Label6.TextAlign = ContentAlignment.TopRight
        '
        'Label1
        '
        Me.Label1.Anchor = AnchorStyles.Right
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(72, 5)
        Me.Label1.Margin = New Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New Size(30, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Title:"
        Me.Label1.TextAlign = ContentAlignment.TopRight
        '
        'SumTit
        '
        Me.SumTit.Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.SumTit.Location = New Point(105, 3)
        Me.SumTit.Name = "SumTit"
        Me.SumTit.Size = New Size(203, 20)
        Me.SumTit.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.Anchor = AnchorStyles.Right
        Me.Label7.AutoSize = True
        Me.Label7.Location = New Point(61, 53)
        Me.Label7.Margin = New Padding(0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New Size(41, 13)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Author:"
        Me.Label7.TextAlign = ContentAlignment.TopRight
        '
        'Label8
        '
        Me.Label8.Anchor = AnchorStyles.Right
        Me.Label8.AutoSize = True
        Me.Label8.Location = New Point(46, 77)
        Me.Label8.Margin = New Padding(0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New Size(56, 13)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "Keywords:"
        Me.Label8.TextAlign = ContentAlignment.TopRight
        '
        'Label9
        '
        Me.Label9.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Location = New Point(40, 102)
        Me.Label9.Margin = New Padding(3, 6, 3, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New Size(59, 13)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Comments:"
        Me.Label9.TextAlign = ContentAlignment.TopRight
        '
        'Label10
        '
        Me.Label10.Anchor = AnchorStyles.Right
        Me.Label10.AutoSize = True
        Me.Label10.Location = New Point(21, 246)
        Me.Label10.Margin = New Padding(0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New Size(81, 13)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "Hyperlink Base:"
        Me.Label10.TextAlign = ContentAlignment.TopRight
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = SystemColors.Control
        Me.TabPage2.Controls.Add(Me.StaLyo)
        Me.TabPage2.Location = New Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New Padding(3)
        Me.TabPage2.Size = New Size(317, 271)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Statistics"
        '
        'StaLyo
        '
        Me.StaLyo.BackColor = SystemColors.Control
        Me.StaLyo.ColumnCount = 2
        Me.StaLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 102.0!))
        Me.StaLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.StaLyo.Controls.Add(Me.StaTot, 1, 4)
        Me.StaLyo.Controls.Add(Me.StaRev, 1, 3)
        Me.StaLyo.Controls.Add(Me.StaLas, 1, 2)
        Me.StaLyo.Controls.Add(Me.StaMod, 1, 1)
        Me.StaLyo.Controls.Add(Me.Label11, 0, 1)
        Me.StaLyo.Controls.Add(Me.Label12, 0, 0)
        Me.StaLyo.Controls.Add(Me.StaCre, 1, 0)
        Me.StaLyo.Controls.Add(Me.Label13, 0, 2)
        Me.StaLyo.Controls.Add(Me.Label14, 0, 3)
        Me.StaLyo.Controls.Add(Me.Label15, 0, 4)
        Me.StaLyo.Dock = DockStyle.Fill
        Me.StaLyo.Location = New Point(3, 3)
        Me.StaLyo.Name = "StaLyo"
        Me.StaLyo.RowCount = 5
        Me.StaLyo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0!))
        Me.StaLyo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0!))
        Me.StaLyo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0!))
        Me.StaLyo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0!))
        Me.StaLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.StaLyo.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0!))
        Me.StaLyo.Size = New Size(311, 265)
        Me.StaLyo.TabIndex = 0
        '
        'StaTot
        '
        Me.StaTot.Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.StaTot.Location = New Point(105, 99)
        Me.StaTot.Name = "StaTot"
        Me.StaTot.Size = New Size(203, 20)
        Me.StaTot.TabIndex = 0
        '
        'StaRev
        '
        Me.StaRev.Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.StaRev.Location = New Point(105, 75)
        Me.StaRev.Name = "StaRev"
        Me.StaRev.Size = New Size(203, 20)
        Me.StaRev.TabIndex = 1
        '
        'StaLas
        '
        Me.StaLas.Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.StaLas.Location = New Point(105, 51)
        Me.StaLas.Name = "StaLas"
        Me.StaLas.Size = New Size(203, 20)
        Me.StaLas.TabIndex = 2
        '
        'StaMod
        '
        Me.StaMod.Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.StaMod.Location = New Point(105, 27)
        Me.StaMod.Name = "StaMod"
        Me.StaMod.Size = New Size(203, 20)
        Me.StaMod.TabIndex = 3
        '
        'Label11
        '
        Me.Label11.Dock = DockStyle.Fill
        Me.Label11.Location = New Point(3, 30)
        Me.Label11.Margin = New Padding(3, 6, 3, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New Size(96, 18)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "Modified:"
        Me.Label11.TextAlign = ContentAlignment.TopRight
        '
        'Label12
        '
        Me.Label12.Dock = DockStyle.Fill
        Me.Label12.Location = New Point(3, 6)
        Me.Label12.Margin = New Padding(3, 6, 3, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New Size(96, 18)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "Created:"
        Me.Label12.TextAlign = ContentAlignment.TopRight
        '
        'StaCre
        '
        Me.StaCre.Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.StaCre.Location = New Point(105, 3)
        Me.StaCre.Name = "StaCre"
        Me.StaCre.Size = New Size(203, 20)
        Me.StaCre.TabIndex = 6
        '
        'Label13
        '
        Me.Label13.Dock = DockStyle.Fill
        Me.Label13.Location = New Point(3, 54)
        Me.Label13.Margin = New Padding(3, 6, 3, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New Size(96, 18)
        Me.Label13.TabIndex = 7
        Me.Label13.Text = "Last Saved By:"
        Me.Label13.TextAlign = ContentAlignment.TopRight
        '
        'Label14
        '
        Me.Label14.Dock = DockStyle.Fill
        Me.Label14.Location = New Point(3, 78)
        Me.Label14.Margin = New Padding(3, 6, 3, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New Size(96, 18)
        Me.Label14.TabIndex = 8
        Me.Label14.Text = "Revision Number"
        Me.Label14.TextAlign = ContentAlignment.TopRight
        '
        'Label15
        '
        Me.Label15.Dock = DockStyle.Fill
        Me.Label15.Location = New Point(3, 102)
        Me.Label15.Margin = New Padding(3, 6, 3, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New Size(96, 163)
        Me.Label15.TabIndex = 9
        Me.Label15.Text = "Total Editing Time:"
        Me.Label15.TextAlign = ContentAlignment.TopRight
        '
        'CusPag
        '
        Me.CusPag.BackColor = SystemColors.Control
        Me.CusPag.Controls.Add(Me.PrcGrd)
        Me.CusPag.Location = New Point(4, 25)
        Me.CusPag.Name = "CusPag"
        Me.CusPag.Padding = New Padding(3)
        Me.CusPag.Size = New Size(317, 271)
        Me.CusPag.TabIndex = 2
        Me.CusPag.Text = "Custom"
        '
        'PrcGrd
        '
        Me.PrcGrd.AllowDrop = True
        Me.PrcGrd.AllowUserToAddRows = False
        Me.PrcGrd.AllowUserToDeleteRows = False
        Me.PrcGrd.AllowUserToResizeRows = False
        Me.PrcGrd.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.PrcGrd.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.PrcGrd.Columns.AddRange(New DataGridViewColumn() {Me.FilNam, Me.PrcRes})
        DataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = SystemColors.Window
        DataGridViewCellStyle1.Font = New Font("Tahoma", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = DataGridViewTriState.[True]
        Me.PrcGrd.DefaultCellStyle = DataGridViewCellStyle1
        Me.PrcGrd.EditMode = DataGridViewEditMode.EditProgrammatically
        Me.PrcGrd.Location = New Point(6, 6)
        Me.PrcGrd.MultiSelect = False
        Me.PrcGrd.Name = "PrcGrd"
        Me.PrcGrd.ReadOnly = True
        Me.PrcGrd.RowHeadersVisible = False
        Me.PrcGrd.RowHeadersWidth = 18
        Me.PrcGrd.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.PrcGrd.Size = New Size(305, 262)
        Me.PrcGrd.TabIndex = 0
        '
        'FilNam
        '
        Me.FilNam.HeaderText = "Name"
        Me.FilNam.Name = "FilNam"
        Me.FilNam.ReadOnly = True
        '
        'PrcRes
        '
        Me.PrcRes.HeaderText = "Value"
        Me.PrcRes.Name = "PrcRes"
        Me.PrcRes.ReadOnly = True
        '
        'AcdDwgDetails
        '
        Me.ClientSize = New Size(605, 313)
        Me.Controls.Add(Me.PrpTab)
        Me.Controls.Add(Me.PreFrm)
        Me.Controls.Add(Me.InfFrm)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AcdDwgDetails"
        Me.Padding = New Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Drawing Details"
        Me.PreFrm.ResumeLayout(False)
        Me.InfFrm.ResumeLayout(False)
        Me.InfFrm.PerformLayout()
        Me.InfLyo.ResumeLayout(False)
        Me.InfLyo.PerformLayout()
        Me.PrpTab.ResumeLayout(False)
        Me.SumPag.ResumeLayout(False)
        Me.SumLyo.ResumeLayout(False)
        Me.SumLyo.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.StaLyo.ResumeLayout(False)
        Me.StaLyo.PerformLayout()
        Me.CusPag.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents Label2 As Label
    Public WithEvents Label3 As Label
    Public WithEvents Label4 As Label
    Public WithEvents Label5 As Label
    Public WithEvents FilTim As Label
    Public WithEvents FilVer As Label
    Public WithEvents FilSiz As Label
    Public WithEvents FilDat As Label
    Public WithEvents PreFrm As GroupBox
    Public WithEvents InfFrm As GroupBox
    Friend WithEvents PrpTab As TabControlX
    Friend WithEvents SumPag As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents CusPag As TabPage
    Friend WithEvents PreImg As PictureBox
    Friend WithEvents NopLbl As Label
    Friend WithEvents SumLyo As TableLayoutPanel
    Public WithEvents Label6 As Label
    Public WithEvents Label1 As Label
    Friend WithEvents SumTit As TextBox
    Public WithEvents Label7 As Label
    Public WithEvents Label8 As Label
    Public WithEvents Label9 As Label
    Public WithEvents Label10 As Label
    Friend WithEvents SumHyp As TextBox
    Friend WithEvents SumCom As TextBox
    Friend WithEvents SumKey As TextBox
    Friend WithEvents SumAut As TextBox
    Friend WithEvents SumSub As TextBox
    Friend WithEvents PrcGrd As DataGridView
    Friend WithEvents FilNam As DataGridViewTextBoxColumn
    Friend WithEvents PrcRes As DataGridViewTextBoxColumn
    Friend WithEvents StaLyo As TableLayoutPanel
    Friend WithEvents StaTot As TextBox
    Friend WithEvents StaRev As TextBox
    Friend WithEvents StaLas As TextBox
    Friend WithEvents StaMod As TextBox
    Public WithEvents Label11 As Label
    Public WithEvents Label12 As Label
    Friend WithEvents StaCre As TextBox
    Public WithEvents Label13 As Label
    Public WithEvents Label14 As Label
    Public WithEvents Label15 As Label
    Friend WithEvents InfLyo As TableLayoutPanel
End Class
