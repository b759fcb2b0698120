Partial Class AppSettings
    Inherits System.Windows.Forms.Form

    Friend WithEvents TabCon As TabControlX
    Friend WithEvents PagGeneral As TabPage
    Friend WithEvents PagBlock As TabPage
    Friend WithEvents BtnLyo As TableLayoutPanel
    Public WithEvents Accept As Button
    Public WithEvents Cancel As Button
    Public WithEvents ShoHlp As Button
    Public WithEvents StaFrm As GroupBox
    Public WithEvents DwgLsp As CheckBox
    Public WithEvents LodQks As CheckBox
    Public WithEvents HtmFrm As GroupBox
    Public WithEvents HtmPad As ComboBox
    Public WithEvents HtmFnt As ComboBox
    Public WithEvents Label1 As Label
    Public WithEvents Label2 As Label
    Public WithEvents Label4 As Label
    Public WithEvents IntFrm As GroupBox
    Public WithEvents IntDat As CheckBox
    Public WithEvents CsvChr As TextBox
    Public WithEvents Label5 As Label
    Public WithEvents FltFrm As GroupBox
    Friend WithEvents PagDraw As TabPage
    Friend WithEvents PagLayer As TabPage
    Friend WithEvents PagReactors As TabPage
    Friend WithEvents PagVariables As TabPage
    Public WithEvents Frame14 As GroupBox
    Public WithEvents BlockPrompt As CheckBox
    Public WithEvents BlkHor As TextBox
    Public WithEvents BlkVer As TextBox
    Public WithEvents BlkElv As TextBox
    Public WithEvents BlkRot As TextBox
    Public WithEvents Label7 As Label
    Public WithEvents Label8 As Label
    Public WithEvents Label9 As Label
    Public WithEvents Label10 As Label
    Public WithEvents Frame10 As GroupBox
    Public WithEvents WipSel As Button
    Public WithEvents WipImg As TextBox
    Public WithEvents Label6 As Label
    Public WithEvents LeaFrm As GroupBox
    Public WithEvents LeaGrp As CheckBox
    Public WithEvents LeaBub As TextBox
    Public WithEvents LeaArr As TextBox
    Public WithEvents Label11 As Label
    Public WithEvents Label12 As Label
    Public WithEvents Frame16 As GroupBox
    Public WithEvents Frame17 As GroupBox
    Public WithEvents LeaPrx As TextBox
    Public WithEvents LeaPry As TextBox
    Public WithEvents Label13 As Label
    Public WithEvents Label14 As Label
    Public WithEvents Frame18 As GroupBox
    Public WithEvents DisSuf As TextBox
    Public WithEvents Label15 As Label
    Public WithEvents IsoFrm As GroupBox
    Public WithEvents LitFrm As GroupBox
    Public WithEvents LayLit As CheckBox
    Public WithEvents CmdFrm As GroupBox
    Public WithEvents CmdTog As CheckBox
    Public WithEvents SnkFrm As GroupBox
    Public WithEvents ReaAutSnk As CheckBox
    Public WithEvents ReaAutSol As CheckBox
    Public WithEvents ReaAutImg As CheckBox
    Public WithEvents ReaAutHat As CheckBox
    Public WithEvents SwtFrm As GroupBox
    Public WithEvents ReaLayOut As CheckBox
    Public WithEvents ReaLayEnd As CheckBox
    Public WithEvents ReaLayBeg As CheckBox
    Public WithEvents OthFrm As GroupBox
    Public WithEvents ReaSavPur As CheckBox
    Public WithEvents ReaZomExt As CheckBox
    Public WithEvents ReaLogMod As CheckBox
    Public WithEvents CntFrm As GroupBox

    Public Sub New()
        ' Settings restored by MainForm_Load must not raise the warnings of their change handlers.
        IsInit = True
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the controls the code uses, laid out plainly: each tab page stacks group boxes, each
    ''' group box holds a table of check boxes or label and input pairs.
    ''' </summary>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        SuspendLayout()

        ' General
        DwgLsp = NewChk("DwgLsp", "Load the drawing's own .lsp file when it opens")
        LodQks = NewChk("LodQks", "Load quick keys")
        StaLyo = NewLyo("StaLyo", 1, 0, DwgLsp, LodQks)
        StaFrm = NewFrm("StaFrm", "Startup", StaLyo)
        Label1 = NewLbl("Label1", "Font:")
        HtmFnt = NewCmb("HtmFnt")
        Label2 = NewLbl("Label2", "Size:")
        HtmSiz = NewCmb("HtmSiz", "1 (8 pt)", "2 (10 pt)", "3 (12 pt)", "4 (14 pt)", "5 (18 pt)", "6 (24 pt)", "7 (36 pt)")
        Label4 = NewLbl("Label4", "Cell padding:")
        HtmPad = NewCmb("HtmPad", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10")
        Label16 = NewLbl("Label16", "Image scale:")
        HtmImg = New NumericUpDown With {.Name = "HtmImg", .DecimalPlaces = 2, .Increment = 0.1D, .Minimum = 0.1D, .Maximum = 10D, .Value = 1D}
        HtmBrd = NewChk("HtmBrd", "Table borders")
        HtmLyo = NewLyo("HtmLyo", 2, 1, Label1, HtmFnt, Label2, HtmSiz, Label4, HtmPad, Label16, HtmImg, HtmBrd)
        HtmFrm = NewFrm("HtmFrm", "HTML Output", HtmLyo)
        IntDat = NewChk("IntDat", "International data format")
        Label5 = NewLbl("Label5", "CSV separator:")
        CsvChr = NewTxt("CsvChr")
        IntLyo = NewLyo("IntLyo", 2, 1, IntDat, Nothing, Label5, CsvChr)
        IntFrm = NewFrm("IntFrm", "Data Exchange", IntLyo)
        FltCpy = NewRad("FltCpy", "Copy")
        FltDro = NewRad("FltDro", "Drop")
        FltRec = NewRad("FltRec", "Recreate")
        FltLyo = NewLyo("FltLyo", 3, 2, FltCpy, FltDro, FltRec)
        FltFrm = NewFrm("FltFrm", "Copy Field Method", FltLyo)
        LnkLok = NewChk("LnkLok", "Lock links")
        LnkRel = NewChk("LnkRel", "Relative paths")
        LnkUpd = NewChk("LnkUpd", "Update links")
        DocLyo = NewLyo("DocLyo", 3, 2, LnkLok, LnkRel, LnkUpd)
        DocFrm = NewFrm("DocFrm", "Links", DocLyo)
        GenPan = NewLyo("GenPan", 1, 0, StaFrm, HtmFrm, IntFrm, FltFrm, DocFrm)
        PagGeneral = NewPag("PagGeneral", "General", GenPan)

        ' Blocks
        BlockPrompt = NewChk("BlockPrompt", "Prompt for scale and rotation")
        Label7 = NewLbl("Label7", "X scale:")
        BlkHor = NewTxt("BlkHor")
        Label8 = NewLbl("Label8", "Y scale:")
        BlkVer = NewTxt("BlkVer")
        Label9 = NewLbl("Label9", "Z scale:")
        BlkElv = NewTxt("BlkElv")
        Label10 = NewLbl("Label10", "Rotation:")
        BlkRot = NewTxt("BlkRot")
        InsertLayout = NewLyo("InsertLayout", 2, 1, BlockPrompt, Nothing, Label7, BlkHor, Label8, BlkVer, Label9, BlkElv, Label10, BlkRot)
        Frame14 = NewFrm("Frame14", "Insertion", InsertLayout)
        PagBlock = NewPag("PagBlock", "Blocks", NewLyo("BlkLyo", 1, 0, Frame14))

        ' Draw
        LeaGrp = NewChk("LeaGrp", "Group leader objects")
        LeaHor = NewRad("LeaHor", "Horizontal text")
        LeaAli = NewRad("LeaAli", "Aligned text")
        Label11 = NewLbl("Label11", "Bubble size:")
        LeaBub = NewTxt("LeaBub")
        Label12 = NewLbl("Label12", "Arrow size:")
        LeaArr = NewTxt("LeaArr")
        LeaLyo = NewLyo("LeaLyo", 2, 1, LeaGrp, Nothing, LeaHor, LeaAli, Label11, LeaBub, Label12, LeaArr)
        LeaFrm = NewFrm("LeaFrm", "Leaders", LeaLyo)
        Label13 = NewLbl("Label13", "X prefix:")
        LeaPrx = NewTxt("LeaPrx")
        Label14 = NewLbl("Label14", "Y prefix:")
        LeaPry = NewTxt("LeaPry")
        LeaPreLayout = NewLyo("LeaPreLayout", 2, 1, Label13, LeaPrx, Label14, LeaPry)
        Frame17 = NewFrm("Frame17", "Coordinate Prefixes", LeaPreLayout)
        Label15 = NewLbl("Label15", "Display suffix:")
        DisSuf = NewTxt("DisSuf")
        Frame18 = NewFrm("Frame18", "Display", NewLyo("DisLyo", 2, 1, Label15, DisSuf))
        Label6 = NewLbl("Label6", "Image:")
        WipImg = NewTxt("WipImg")
        WipSel = NewBtn("WipSel", "...")
        Frame10 = NewFrm("Frame10", "Wipeout", NewLyo("WipLyo", 3, 1, Label6, WipImg, WipSel))
        DrwLyo = NewLyo("DrwLyo", 1, 0, LeaFrm, Frame17, Frame18, Frame10)
        PagDraw = NewPag("PagDraw", "Draw", DrwLyo)

        ' Layers
        LayFrz = NewRad("LayFrz", "Freeze")
        LayOff = NewRad("LayOff", "Off")
        IsoLyo = NewLyo("IsoLyo", 2, 1, LayFrz, LayOff)
        IsoFrm = NewFrm("IsoFrm", "Isolate Method", IsoLyo)
        LayLit = NewChk("LayLit", "Display the layer of highlighted objects")
        LitLyo = NewLyo("LitLyo", 1, 0, LayLit)
        LitFrm = NewFrm("LitFrm", "Highlight", LitLyo)
        CmdTog = NewChk("CmdTog", "Switch to these layers while matching commands run")
        CmdAdd = NewTsb("CmdAdd", "Add", "Add a row")
        CmdDel = NewTsb("CmdDel", "Delete", "Delete the selected rows")
        CmdOne = New ToolStripSeparator With {.Name = "CmdOne"}
        CmdClr = NewTsb("CmdClr", "Clear", "Delete all rows")
        CmdBar = New ToolStrip With {.Name = "CmdBar", .GripStyle = ToolStripGripStyle.Hidden, .Enabled = False}
        CmdBar.Items.AddRange(New ToolStripItem() {CmdAdd, CmdDel, CmdOne, CmdClr})
        PatNam = New DataGridViewTextBoxColumn With {.Name = "PatNam", .HeaderText = "Command Pattern", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill}
        LayNam = New DataGridViewTextBoxColumn With {.Name = "LayNam", .HeaderText = "Layer", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill}
        CmdGrd = NewGrd("CmdGrd", PatNam, LayNam)
        CmdGrd.Enabled = False
        CmdLyo = NewLyo("CmdLyo", 1, 0, CmdTog, CmdBar, CmdGrd)
        CmdFrm = NewFrm("CmdFrm", "Command Layers", CmdLyo, True)
        LayLyo = NewLyo("LayLyo", 1, 0, IsoFrm, LitFrm, CmdFrm)
        PagLayer = NewPag("PagLayer", "Layers", LayLyo)

        ' Reactors
        ReaAutSnk = NewChk("ReaAutSnk", "Send new objects to back")
        ReaAutSol = NewChk("ReaAutSol", "Solid hatches")
        ReaAutImg = NewChk("ReaAutImg", "Raster images")
        ReaAutHat = NewChk("ReaAutHat", "Hatches")
        SnkLyo = NewLyo("SnkLyo", 1, 0, ReaAutSnk, ReaAutSol, ReaAutImg, ReaAutHat)
        SnkFrm = NewFrm("SnkFrm", "Auto Sink", SnkLyo)
        ReaLayOut = NewChk("ReaLayOut", "Track layout switching")
        ReaLayBeg = NewChk("ReaLayBeg", "Restore the layout's layer state on entering it")
        ReaLayEnd = NewChk("ReaLayEnd", "Save the layout's layer state on leaving it")
        SwtLyo = NewLyo("SwtLyo", 1, 0, ReaLayOut, ReaLayBeg, ReaLayEnd)
        SwtFrm = NewFrm("SwtFrm", "Layout Switch", SwtLyo)
        ReaSavDwg = NewChk("ReaSavDwg", "Save the drawing every")
        ReaSavCnt = NewTxt("ReaSavCnt")
        ReaSavCnt.Width = 50
        Label31 = NewLbl("Label31", "commands")
        CntLyo = NewLyo("CntLyo", 3, 2, ReaSavDwg, ReaSavCnt, Label31)
        CntFrm = NewFrm("CntFrm", "Command Count", CntLyo)
        ReaBlkDuo = NewChk("ReaBlkDuo", "Update all blocks when a drawing opens")
        ReaBlkDus = NewChk("ReaBlkDus", "Update the data source when a drawing is saved")
        DatLyo = NewLyo("DatLyo", 1, 0, ReaBlkDuo, ReaBlkDus)
        DatFrm = NewFrm("DatFrm", "Data Blocks", DatLyo)
        ReaSavPur = NewChk("ReaSavPur", "Purge before saving")
        ReaZomExt = NewChk("ReaZomExt", "Zoom extents when a drawing opens")
        ReaLogMod = NewChk("ReaLogMod", "Log modifications in the drawing properties")
        ReaUpdMtx = NewChk("ReaUpdMtx", "Update mtext to the current text style when a drawing opens")
        OthLyo = NewLyo("OthLyo", 1, 0, ReaSavPur, ReaZomExt, ReaLogMod, ReaUpdMtx)
        OthFrm = NewFrm("OthFrm", "Other", OthLyo)
        ReaWrn = NewLbl("ReaWrn", "Reactor changes take effect the next time ToolPac loads.")
        ReaLyo = NewLyo("ReaLyo", 1, 0, SnkFrm, SwtFrm, CntFrm, DatFrm, OthFrm, ReaWrn)
        PagReactors = NewPag("PagReactors", "Reactors", ReaLyo)

        ' Variables
        LodVar = NewChk("LodVar", "Set these variables in every new drawing")
        VarAdd = NewTsb("VarAdd", "Add", "Add a row")
        VarDel = NewTsb("VarDel", "Delete", "Delete the selected rows")
        VarSrt = NewTsb("VarSrt", "Sort", "Sort by variable name")
        VarOne = New ToolStripSeparator With {.Name = "VarOne"}
        VarGet = NewTsb("VarGet", "Get", "Read the current value of the selected variable")
        VarTwo = New ToolStripSeparator With {.Name = "VarTwo"}
        VarPrt = NewTsb("VarPrt", "Print", "Show the list in the browser")
        VarBar = New ToolStrip With {.Name = "VarBar", .GripStyle = ToolStripGripStyle.Hidden}
        VarBar.Items.AddRange(New ToolStripItem() {VarAdd, VarDel, VarSrt, VarOne, VarGet, VarTwo, VarPrt})
        _Variable = New DataGridViewComboBoxColumn With {.Name = "_Variable", .HeaderText = "Variable", .Sorted = True, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill}
        _Value = New DataGridViewTextBoxColumn With {.Name = "_Value", .HeaderText = "Value", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill}
        VarGrd = NewGrd("VarGrd", _Variable, _Value)
        VarLyo = NewLyo("VarLyo", 1, 0, LodVar, VarBar, VarGrd)
        PagVariables = NewPag("PagVariables", "Variables", VarLyo)

        ' Hover: the list order matches HovAll and HovTok.
        HovLst = New ListBox With {.Name = "HovLst", .Dock = DockStyle.Fill, .IntegralHeight = False}
        HovLst.Items.AddRange(New Object() {"3DFace", "Arc", "Circle", "Image", "Insert", "Line", "Mtext", "Point", "Polyline", "Polyline2d", "Polyline3d", "Solid3d", "Spline", "Table", "Text"})
        ObjFrm = NewFrm("ObjFrm", "Object", NewLyo("ObjLyo", 1, 0, HovLst), True)
        HovFld = New ListBox With {.Name = "HovFld", .Dock = DockStyle.Fill, .IntegralHeight = False}
        HovPst = NewBtn("HovPst", "Paste")
        FldLyo = NewLyo("FldLyo", 1, 0, HovFld, HovPst)
        FldFrm = NewFrm("FldFrm", "Fields", FldLyo, True)
        HovEdt = New TextBox With {.Name = "HovEdt", .Dock = DockStyle.Fill, .Multiline = True, .AcceptsReturn = True, .WordWrap = False, .ScrollBars = ScrollBars.Both}
        HovNes = NewRad("HovNes", "Nested object (Ctrl: primary)")
        HovPri = NewRad("HovPri", "Primary object (Ctrl: nested)")
        HovIni = NewChk("HovIni", "Start hover when ToolPac loads")
        OptLyo = NewLyo("OptLyo", 1, 0, HovNes, HovPri, HovIni)
        OptFrm = NewFrm("OptFrm", "Options", OptLyo)
        HovLyo = New TableLayoutPanel With {.Name = "HovLyo", .ColumnCount = 2, .RowCount = 3}
        HovLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        HovLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        HovLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        HovLyo.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        HovLyo.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        HovLyo.Controls.Add(ObjFrm, 0, 0)
        HovLyo.Controls.Add(FldFrm, 1, 0)
        HovLyo.Controls.Add(HovEdt, 0, 1)
        HovLyo.SetColumnSpan(HovEdt, 2)
        HovLyo.Controls.Add(OptFrm, 0, 2)
        HovLyo.SetColumnSpan(OptFrm, 2)
        PagHover = NewPag("PagHover", "Hover", HovLyo)

        ' Tabs and buttons
        TabCon = New TabControlX With {.Name = "TabCon", .Dock = DockStyle.Fill}
        TabCon.TabPages.AddRange(New TabPage() {PagGeneral, PagBlock, PagDraw, PagLayer, PagReactors, PagVariables, PagHover})
        Accept = NewBtn("Accept", "OK")
        Cancel = NewBtn("Cancel", "Cancel")
        ShoHlp = NewBtn("ShoHlp", "Help")
        BtnLyo = NewLyo("BtnLyo", 4, 0, Nothing, Accept, Cancel, ShoHlp)
        BtnLyo.Dock = DockStyle.Bottom
        Controls.Add(TabCon)
        Controls.Add(BtnLyo)

        Name = "AppSettings"
        Text = "ToolPac Settings"
        ClientSize = New Size(520, 640)
        MinimumSize = New Size(400, 400)
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        AcceptButton = Accept
        CancelButton = Cancel
        ResumeLayout(False)
        PerformLayout()
    End Sub

    ' Table of Col columns filled row by row (Nothing leaves a cell empty); column Fil takes the spare
    ' width, and the row of a docked-fill control the spare height.
    Private Shared Function NewLyo(ByVal Nam As String, ByVal Col As Integer, ByVal Fil As Integer, ByVal ParamArray Ctl() As Control) As TableLayoutPanel
        Dim Lyo As New TableLayoutPanel With {.Name = Nam, .ColumnCount = Col, .RowCount = (Ctl.Length + Col - 1) \ Col, .AutoSize = True, .Dock = DockStyle.Fill}
        For Idx As Integer = 0 To Col - 1
            Lyo.ColumnStyles.Add(If(Idx = Fil, New ColumnStyle(SizeType.Percent, 100), New ColumnStyle(SizeType.AutoSize)))
        Next
        For Idx As Integer = 0 To Lyo.RowCount - 1
            Lyo.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Next
        For Each Itm As Control In Ctl
            If Itm Is Nothing Then
                Itm = New Label With {.AutoSize = True}
            ElseIf Itm.Dock = DockStyle.Fill Then
                Lyo.RowStyles(Lyo.Controls.Count \ Col) = New RowStyle(SizeType.Percent, 100)
            ElseIf Itm.Dock = DockStyle.None Then
                Itm.Anchor = If(TypeOf Itm Is TextBox OrElse TypeOf Itm Is ComboBox OrElse TypeOf Itm Is NumericUpDown, AnchorStyles.Left Or AnchorStyles.Right, AnchorStyles.Left)
            End If
            Lyo.Controls.Add(Itm)
        Next
        Return Lyo
    End Function
    ' Group box sized to its table, or filling its cell (Fil) with the table filling it.
    Private Shared Function NewFrm(ByVal Nam As String, ByVal Txt As String, ByVal Lyo As Control, Optional ByVal Fil As Boolean = False) As GroupBox
        Dim Frm As New GroupBox With {.Name = Nam, .Text = Txt, .AutoSize = Not Fil, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Dock = If(Fil, DockStyle.Fill, DockStyle.Top)}
        Lyo.Dock = Frm.Dock
        Frm.Controls.Add(Lyo)
        Return Frm
    End Function
    Private Shared Function NewPag(ByVal Nam As String, ByVal Txt As String, ByVal Lyo As TableLayoutPanel) As TabPage
        Dim Pag As New TabPage(Txt) With {.Name = Nam, .Padding = New Padding(3), .UseVisualStyleBackColor = True}
        Lyo.AutoSize = False
        Lyo.AutoScroll = True
        Lyo.Dock = DockStyle.Fill
        Pag.Controls.Add(Lyo)
        Return Pag
    End Function
    Private Shared Function NewGrd(ByVal Nam As String, ByVal ParamArray Col() As DataGridViewColumn) As DataGridView
        Dim Grd As New DataGridView With {.Name = Nam, .Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersWidth = 24}
        Grd.Columns.AddRange(Col)
        Return Grd
    End Function
    Private Shared Function NewTsb(ByVal Nam As String, ByVal Txt As String, ByVal Tip As String) As ToolStripButton
        Return New ToolStripButton(Txt) With {.Name = Nam, .DisplayStyle = ToolStripItemDisplayStyle.Text, .ToolTipText = Tip}
    End Function
    Private Shared Function NewCmb(ByVal Nam As String, ByVal ParamArray Itm() As String) As ComboBox
        Dim Cmb As New ComboBox With {.Name = Nam}
        Cmb.Items.AddRange(Itm)
        Return Cmb
    End Function
    Private Shared Function NewChk(ByVal Nam As String, ByVal Txt As String) As CheckBox
        Return New CheckBox With {.Name = Nam, .Text = Txt, .AutoSize = True}
    End Function
    Private Shared Function NewRad(ByVal Nam As String, ByVal Txt As String) As RadioButton
        Return New RadioButton With {.Name = Nam, .Text = Txt, .AutoSize = True}
    End Function
    Private Shared Function NewLbl(ByVal Nam As String, ByVal Txt As String) As Label
        Return New Label With {.Name = Nam, .Text = Txt, .AutoSize = True}
    End Function
    Private Shared Function NewTxt(ByVal Nam As String) As TextBox
        Return New TextBox With {.Name = Nam}
    End Function
    Private Shared Function NewBtn(ByVal Nam As String, ByVal Txt As String) As Button
        Return New Button With {.Name = Nam, .Text = Txt, .AutoSize = True, .UseVisualStyleBackColor = True}
    End Function
End Class
