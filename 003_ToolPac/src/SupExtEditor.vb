Imports System.IO
Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Microsoft.Win32

''' <summary>
''' The active document, editor and space, the host's system variables, command-line output,
''' progress, help, transient graphics, views and documents.
''' </summary>
Public Module SupExtEditor

    Public Enum ProductEnum
        AutoCAD
        IntelliCAD
    End Enum

    Private EchOpn As Boolean                     'last echo left its line open
    Private PrgLbl As String = "", PrgMax As Long, PrgPos As Long, PrgPct As Integer = -1
    Private HlpFil As String = "", CmdHlp As String = ""

#Region "Active objects and system variables"

    Public Function ActEdt() As Editor
        Return Core.Application.DocumentManager.MdiActiveDocument.Editor
    End Function

    Public ReadOnly Property ActDwg As Database
        Get
            Return Core.Application.DocumentManager.MdiActiveDocument.Database
        End Get
    End Property

    ''' <summary>The innermost open transaction of the active drawing (Nothing when none is open).</summary>
    Public ReadOnly Property ActTrn As Transaction
        Get
            Return ActDwg.TransactionManager.TopTransaction
        End Get
    End Property

    ''' <summary>The current space (model or layout) opened for write, in the open transaction if any.</summary>
    Public Function ActSpc() As BlockTableRecord
        Return CType(ActDwg.CurrentSpaceId.GetObject(OpenMode.ForWrite), BlockTableRecord)
    End Function

    Public Function ActiveLayer() As String
        Return CStr(SysVar("CLAYER"))
    End Function

    ''' <summary>Colour index of the current entity colour (256 ByLayer, 0 ByBlock).</summary>
    Public Function ActiveColor() As Integer
        Return ActDwg.Cecolor.ColorIndex
    End Function

    Private Function SysVar(ByVal VarNam As String) As Object
        Return Core.Application.GetSystemVariable(VarNam)
    End Function

    Public Function Decimals(ByVal Edt As Editor) As Integer
        Return CInt(SysVar("LUPREC"))
    End Function

    Public Function TextSize(ByVal Edt As Editor) As Double
        Return CDbl(SysVar("TEXTSIZE"))
    End Function

    Public Function InsUnits(ByVal Edt As Editor) As Integer
        Return CInt(SysVar("INSUNITS"))
    End Function

    ''' <summary>Release number from ACADVER, e.g. "24.1s" gives 24.1.</summary>
    Public Function VersionNum(ByVal Edt As Editor) As Double
        Dim VerStr As String = CStr(SysVar("ACADVER")), NumLen As Integer = 0
        While NumLen < VerStr.Length AndAlso (Char.IsDigit(VerStr(NumLen)) OrElse VerStr(NumLen) = "."c) : NumLen += 1 : End While
        Return Double.Parse(VerStr.Substring(0, NumLen), Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function ProductName(ByVal Edt As Editor) As String
        Return CStr(SysVar("PRODUCT"))
    End Function

    ''' <summary>AutoCAD when PRODUCT names it; any other host counts as the IntelliCAD family.</summary>
    Public Function ProductType(ByVal Edt As Editor) As ProductEnum
        Return If(ProductName(Edt).IndexOf("AutoCAD", StringComparison.OrdinalIgnoreCase) >= 0, ProductEnum.AutoCAD, ProductEnum.IntelliCAD)
    End Function

    ''' <summary>The host's user registry key, e.g. "Software\Product\R24.1".</summary>
    Public Function ProductKeyFull(ByVal Edt As Editor) As String
        Return "Software\" & ProductName(Edt) & "\R" & VersionNum(Edt).ToString("0.0", Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function BitDepth(ByVal Edt As Editor) As Integer
        Return If(Environment.Is64BitProcess, 64, 32)
    End Function

    ''' <summary>Only AutoCAD hosts have the STL export the face commands need.</summary>
    Public Function StlOutCapable() As Boolean
        Return ProductType(ActEdt) = ProductEnum.AutoCAD
    End Function

    ''' <summary>COLORTHEME 0 is the dark theme.</summary>
    Public Function DarkTheme(ByVal Edt As Editor) As Boolean
        Return CInt(SysVar("COLORTHEME")) = 0
    End Function

    ''' <summary>The drawing area background, which follows the theme.</summary>
    Public Function BackColor(ByVal Edt As Editor) As System.Drawing.Color
        Return If(DarkTheme(Edt), System.Drawing.Color.FromArgb(33, 40, 48), System.Drawing.Color.White)
    End Function

    ''' <summary>False when the name holds a character symbol names may not have.</summary>
    Public Function ValidName(ByVal Edt As Editor, ByVal SymNam As String) As Boolean
        Return SymNam.Length <= 255 AndAlso SymNam.IndexOfAny("<>/\"":;?*|,=`".ToCharArray) < 0
    End Function

#End Region

#Region "Drawing and documents"

    Public Function FullName(ByVal Edt As Editor) As String
        Return Edt.Document.Name
    End Function

    Public Function DwgPath(ByVal Edt As Editor) As String
        Return Path.GetDirectoryName(Edt.Document.Name)
    End Function

    Public Function Prefix(ByVal Edt As Editor) As String
        Return CStr(SysVar("DWGPREFIX"))
    End Function

    Public Function Titled(ByVal Edt As Editor) As Boolean
        Return Edt.Document.IsNamedDrawing
    End Function

    Public Function DwgGuid(ByVal Edt As Editor) As String
        Return Edt.Document.Database.FingerprintGuid
    End Function

    Public Function HasImages(ByVal Edt As Editor) As Boolean
        Using Trn As Transaction = Edt.Document.Database.TransactionManager.StartTransaction
            Dim DicOid As ObjectId = RasterImageDef.GetImageDictionary(Edt.Document.Database)
            If DicOid.IsNull Then Return False
            For Each DicEnt As DBDictionaryEntry In CType(Trn.GetObject(DicOid, OpenMode.ForRead), DBDictionary) : Return True : Next
            Return False
        End Using
    End Function

    Public Sub Save(ByVal Edt As Editor, ByVal FilNam As String)
        Edt.Document.Database.SaveAs(FilNam, DwgVersion.Current)
    End Sub

    ''' <summary>Saves every named drawing under its own name and returns how many were saved.</summary>
    Public Function SaveAll(ByVal Edt As Editor) As Integer
        Dim SavQty As Integer = 0
        For Each WrkDoc As Document In Core.Application.DocumentManager
            If WrkDoc.IsNamedDrawing Then WrkDoc.Database.SaveAs(WrkDoc.Name, DwgVersion.Current) : SavQty += 1
        Next
        Return SavQty
    End Function

    Public Function DocumentCount(ByVal Edt As Editor) As Integer
        Return Core.Application.DocumentManager.Count
    End Function

    Public Sub DwgOpen(ByVal Edt As Editor, ByVal FilNam As String, ByVal RedOnl As Boolean)
        Core.Application.DocumentManager.Open(FilNam, RedOnl)
    End Sub

    ''' <summary>Makes the open document with this path (else the first with its file name) the active one.</summary>
    Public Sub Activate(ByVal Edt As Editor, ByVal DwgNam As String)
        Dim DocLst As List(Of Document) = Core.Application.DocumentManager.Cast(Of Document).ToList
        Dim WrkDoc As Document = If(DocLst.FirstOrDefault(Function(d) String.Equals(d.Name, DwgNam, StringComparison.OrdinalIgnoreCase)),
                                    DocLst.FirstOrDefault(Function(d) String.Equals(Path.GetFileName(d.Name), Path.GetFileName(DwgNam), StringComparison.OrdinalIgnoreCase)))
        If WrkDoc IsNot Nothing Then Core.Application.DocumentManager.MdiActiveDocument = WrkDoc
    End Sub

    ''' <summary>Title of the host's main window; a host without one is named with its drawing, as a title shows them.</summary>
    Public Function Caption(ByVal Edt As Editor) As String
        Dim HstPrc As Process = Process.GetCurrentProcess
        If HstPrc.MainWindowHandle <> IntPtr.Zero Then Return HstPrc.MainWindowTitle
        Return ProductName(Edt) & " - [" & Path.GetFileName(Edt.Document.Name) & "]"
    End Function

    ''' <summary>Screen rectangle the host's drawing window covers (empty when there is no screen).</summary>
    Public Function WindowsRect(ByVal Edt As Editor) As Rectangle
        Try
            Return Screen.PrimaryScreen.WorkingArea
        Catch ex As Exception
            Return Rectangle.Empty
        End Try
    End Function

    ''' <summary>
    ''' Erases the blocks, layers and linetypes nothing refers to. A block used only inside another
    ''' unused block goes on the next call. The Database form gives the number erased.
    ''' </summary>
    Public Sub PurgeAll(ByVal Edt As Editor)
        PurgeAll(Edt.Document.Database)
    End Sub

    Public Function PurgeAll(ByVal Dbs As Database) As Integer
        Dim PurCnt As Integer
        Using Trn As Transaction = Dbs.TransactionManager.StartTransaction
            Dim UsdOid As New HashSet(Of ObjectId) From {Dbs.Clayer, Dbs.Celtype}
            Dim BlkTbl As BlockTable = Trn.GetObject(Dbs.BlockTableId, OpenMode.ForRead)
            For Each BtrOid As ObjectId In BlkTbl
                For Each EntOid As ObjectId In CType(Trn.GetObject(BtrOid, OpenMode.ForRead), BlockTableRecord)
                    Dim WrkEnt As Entity = TryCast(Trn.GetObject(EntOid, OpenMode.ForRead), Entity)
                    If WrkEnt Is Nothing Then Continue For
                    UsdOid.Add(WrkEnt.LayerId) : UsdOid.Add(WrkEnt.LinetypeId)
                    If TypeOf WrkEnt Is BlockReference Then UsdOid.Add(CType(WrkEnt, BlockReference).BlockTableRecord)
                Next
            Next
            Dim KeeNam As New List(Of String) From {"0", "Defpoints", "ByLayer", "ByBlock", "Continuous"}
            For Each TblOid As ObjectId In {Dbs.BlockTableId, Dbs.LayerTableId, Dbs.LinetypeTableId}
                For Each RecOid As ObjectId In CType(Trn.GetObject(TblOid, OpenMode.ForRead), SymbolTable)
                    Dim SymRec As SymbolTableRecord = Trn.GetObject(RecOid, OpenMode.ForRead)
                    If UsdOid.Contains(RecOid) OrElse SymRec.IsDependent OrElse SymRec.Name.StartsWith("*") OrElse
                       KeeNam.Contains(SymRec.Name, StringComparer.OrdinalIgnoreCase) Then Continue For
                    If TypeOf SymRec Is BlockTableRecord AndAlso CType(SymRec, BlockTableRecord).IsLayout Then Continue For
                    SymRec.UpgradeOpen() : SymRec.Erase() : PurCnt += 1
                Next
            Next
            Trn.Commit()
        End Using
        Return PurCnt
    End Function

#End Region

#Region "Command line"

    ''' <summary>
    ''' Writes a message on its own line. With EndLin False the line stays open as a progress note,
    ''' and the next message starts with a carriage return so it takes the note's place.
    ''' </summary>
    Public Sub EchoString(ByVal Edt As Editor, ByVal EchMsg As Object, Optional ByVal EndLin As Boolean = True)
        Edt.WriteMessage(If(EchOpn, vbCr, vbLf) & Convert.ToString(EchMsg))
        EchOpn = Not EndLin
    End Sub

    Public Sub ShowPrompt(ByVal Edt As Editor)
        EchOpn = False
        Edt.WriteMessage(vbLf & "Command: ")
    End Sub

    Public Sub ShowTextScreen(ByVal Edt As Editor)
        Autodesk.AutoCAD.ApplicationServices.Application.DisplayTextScreen = True
    End Sub

    ''' <summary>Queues the text at the command line, as typed, once the current command ends.</summary>
    Public Sub SendCommand(ByVal Edt As Editor, ByVal CmdStr As String, ByVal ActDoc As Boolean, ByVal WrpUpi As Boolean, ByVal EchCmd As Boolean)
        Edt.Document.SendStringToExecute(CmdStr, ActDoc, WrpUpi, EchCmd)
    End Sub

    ''' <summary>
    ''' Runs a command at once: the first value names it, the others answer its prompts ("" is Enter).
    ''' Returns OK, or Error when the host refused it.
    ''' </summary>
    Public Function RunCommand(ByVal CmdBuf As ResultBuffer) As PromptStatus
        Try
            ActEdt.Command(CmdBuf.AsArray.Select(Function(TypVal) TypVal.Value).ToArray)
            Return PromptStatus.OK
        Catch ex As Exception
            Return PromptStatus.Error
        End Try
    End Function

    ''' <summary>Loads a lisp file, looked for as given and then on the support path.</summary>
    Public Sub LoadLisp(ByVal LspFil As String)
        Dim FndFil As String = LspFil
        If Not File.Exists(FndFil) Then
            FndFil = SupportPaths(ActEdt).Select(Function(PthDir) Path.Combine(PthDir, Path.GetFileName(LspFil))).FirstOrDefault(AddressOf File.Exists)
        End If
        If FndFil IsNot Nothing Then ActEdt.Document.SendStringToExecute("(load """ & FndFil.Replace("\", "/") & """) ", False, False, False)
    End Sub

    ''' <summary>The support file search path, kept under the host's registry key.</summary>
    Private Function SupportPaths(ByVal Edt As Editor) As List(Of String)
        Using RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey(ProductKeyFull(Edt) & "\General")
            Dim PthStr As String = If(RegKey Is Nothing, "", CStr(RegKey.GetValue("ACAD", "")))
            Return PthStr.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries).ToList
        End Using
    End Function

    ''' <summary>Adds the folder to the support file search path unless it is there; False on failure.</summary>
    Public Function SupportPathAdd(ByVal Edt As Editor, ByVal PthDir As String) As Boolean
        Try
            Dim PthLst As List(Of String) = SupportPaths(Edt)
            If PthLst.Any(Function(s) String.Equals(s.TrimEnd("\"c, "/"c), PthDir.TrimEnd("\"c, "/"c), StringComparison.OrdinalIgnoreCase)) Then Return True
            PthLst.Add(PthDir)
            Using RegKey As RegistryKey = Registry.CurrentUser.CreateSubKey(ProductKeyFull(Edt) & "\General")
                RegKey.SetValue("ACAD", String.Join(";", PthLst))
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Numbered list of choices and an integer prompt until a listed number (from 1) is given.</summary>
    Public Function ListSelect(ByVal Edt As Editor, ByVal OptLst As List(Of String), ByVal PmtStr As String) As PromptIntegerResult
        For OptInt As Integer = 0 To OptLst.Count - 1 : EchoString(Edt, (OptInt + 1).ToString & ". " & OptLst(OptInt)) : Next
        Do
            Dim IntRes As PromptIntegerResult = Edt.GetInteger(New PromptIntegerOptions(vbLf & PmtStr & " [1-" & OptLst.Count & "]:"))
            If IntRes.Status <> PromptStatus.OK OrElse (IntRes.Value >= 1 AndAlso IntRes.Value <= OptLst.Count) Then Return IntRes
            EchoString(Edt, "Value must be between 1 and " & OptLst.Count & ".")
        Loop
    End Function

#End Region

#Region "Progress"

    Public Sub ProgressInit(ByVal Edt As Editor, ByVal PrgTxt As String, ByVal PrgQty As Long)
        PrgLbl = PrgTxt.TrimEnd : PrgMax = PrgQty : PrgPos = 0 : PrgPct = -1
        ProgressShow(Edt)
    End Sub

    Public Sub ProgressBump(ByVal Edt As Editor)
        PrgPos += 1
        ProgressShow(Edt)
    End Sub

    Public Sub ProgressStop(ByVal Edt As Editor)
        If PrgPct >= 0 Then EchoString(Edt, PrgLbl & " " & PrgPos & " of " & PrgMax, True)
        PrgPct = -1
    End Sub

    ''' <summary>The meter shows in steps of a quarter, each replacing the one before; the end shows the count done.</summary>
    Private Sub ProgressShow(ByVal Edt As Editor)
        Dim CurPct As Integer = CInt(Math.Min(100 * PrgPos \ Math.Max(PrgMax, 1), 100) \ 25) * 25
        If CurPct = PrgPct Then Exit Sub
        PrgPct = CurPct
        EchoString(Edt, PrgLbl & " " & CurPct & "%", False)
    End Sub

#End Region

#Region "Help and forms"

    Public Sub SetHelpFile(ByVal Edt As Editor, ByVal HlpNam As String)
        HlpFil = Path.Combine(Path.GetDirectoryName(GetType(SupExtEditor).Assembly.Location), HlpNam & ".chm")
    End Sub

    ''' <summary>Topic for help during the current command; "" takes the command's own name.</summary>
    Public Sub SetCommandHelp(ByVal Edt As Editor, ByVal HlpTop As String)
        CmdHlp = If(HlpTop = "", CStr(SysVar("CMDNAMES")), HlpTop)
    End Sub

    ''' <summary>Opens the help file at a topic (marks such as "@" or "!" dropped, ".htm" added); "" is the command's topic.</summary>
    Public Sub ShowHelp(ByVal Edt As Editor, ByVal HlpTop As String)
        Dim TopStr As String = If(HlpTop = "", CmdHlp, HlpTop).TrimStart("@"c, "!"c)
        If Not TopStr.EndsWith(".htm", StringComparison.OrdinalIgnoreCase) Then TopStr &= ".htm"
        If Not File.Exists(HlpFil) Then EchoString(Edt, "DS> Help file not found [" & HlpFil & "]") : Exit Sub
        Try
            Help.ShowHelp(Nothing, HlpFil, HelpNavigator.Topic, TopStr)
        Catch ex As Exception
            EchoString(Edt, "DS> Help could not be shown [" & TopStr & "]: " & ex.Message)
        End Try
    End Sub

    ''' <summary>Hides a form while the user works in the drawing; a modal one stays open, only unseen.</summary>
    Public Sub FormHide(ByVal Edt As Editor, ByVal WrkFrm As Form, ByVal UpdScr As Boolean)
        If WrkFrm.Modal Then WrkFrm.Opacity = 0 Else WrkFrm.Hide()
        If UpdScr Then Edt.UpdateScreen()
    End Sub

    Public Sub FormShow(ByVal Edt As Editor, ByVal WrkFrm As Form, ByVal UpdScr As Boolean)
        If WrkFrm.Modal Then WrkFrm.Opacity = 1 Else WrkFrm.Show()
        WrkFrm.Activate()
        If UpdScr Then Edt.UpdateScreen()
    End Sub

#End Region

#Region "Transient graphics"

    ''' <summary>Removes the temporary vectors by regenerating the display.</summary>
    Public Sub DrawClear(ByVal Edt As Editor)
        Edt.Regen()
    End Sub

    Public Sub DrawLine(ByVal Edt As Editor, ByVal SrtPnt As Point3d, ByVal EndPnt As Point3d, ByVal ColIdx As Integer)
        Edt.DrawVector(SrtPnt, EndPnt, ColIdx, False)
    End Sub

    ''' <summary>Marker size: a fiftieth of the view height.</summary>
    Private Function MarkSize(ByVal Edt As Editor) As Double
        Return Edt.GetCurrentView.Height / 50
    End Function

    Private Sub DrawClosed(ByVal Edt As Editor, ByVal CorPts As List(Of Point3d), ByVal ColIdx As Integer)
        For PtrInt As Integer = 0 To CorPts.Count - 1
            Edt.DrawVector(CorPts(PtrInt), CorPts((PtrInt + 1) Mod CorPts.Count), ColIdx, False)
        Next
    End Sub

    ''' <summary>An arrow from the point toward the azimuth (degrees clockwise from north).</summary>
    Public Sub DrawPointer(ByVal Edt As Editor, ByVal BasPnt As Point3d, ByVal AzmDeg As Double, ByVal ColIdx As Integer)
        Dim Siz As Double = MarkSize(Edt) * 2, AngRad As Double = (90 - AzmDeg) * Math.PI / 180
        Dim TipPnt As New Point3d(BasPnt.X + Siz * Math.Cos(AngRad), BasPnt.Y + Siz * Math.Sin(AngRad), BasPnt.Z)
        Edt.DrawVector(BasPnt, TipPnt, ColIdx, False)
        For Each SidAng As Double In {AngRad + Math.PI * 0.85, AngRad - Math.PI * 0.85}
            Edt.DrawVector(TipPnt, New Point3d(TipPnt.X + Siz * 0.3 * Math.Cos(SidAng), TipPnt.Y + Siz * 0.3 * Math.Sin(SidAng), BasPnt.Z), ColIdx, False)
        Next
    End Sub

    Public Sub DrawSquare(ByVal Edt As Editor, ByVal CenPnt As Point3d, ByVal ColIdx As Integer)
        Dim Hlf As Double = MarkSize(Edt) / 2
        DrawClosed(Edt, New List(Of Point3d) From {New Point3d(CenPnt.X - Hlf, CenPnt.Y - Hlf, CenPnt.Z), New Point3d(CenPnt.X + Hlf, CenPnt.Y - Hlf, CenPnt.Z),
                                                   New Point3d(CenPnt.X + Hlf, CenPnt.Y + Hlf, CenPnt.Z), New Point3d(CenPnt.X - Hlf, CenPnt.Y + Hlf, CenPnt.Z)}, ColIdx)
    End Sub

    Public Sub DrawTriangle(ByVal Edt As Editor, ByVal CenPnt As Point3d, ByVal ColIdx As Integer)
        Dim Hlf As Double = MarkSize(Edt) / 2
        DrawClosed(Edt, New List(Of Point3d) From {New Point3d(CenPnt.X - Hlf, CenPnt.Y - Hlf, CenPnt.Z), New Point3d(CenPnt.X + Hlf, CenPnt.Y - Hlf, CenPnt.Z),
                                                   New Point3d(CenPnt.X, CenPnt.Y + Hlf, CenPnt.Z)}, ColIdx)
    End Sub

    ''' <summary>An X at the point in the active editor; colour -1 draws in XOR, so a second call removes it.</summary>
    Public Sub GrMarker(ByVal CenPnt As Point3d, ByVal ColIdx As Integer)
        Dim Edt As Editor = ActEdt(), Hlf As Double = MarkSize(Edt) / 2
        Edt.DrawVector(New Point3d(CenPnt.X - Hlf, CenPnt.Y - Hlf, CenPnt.Z), New Point3d(CenPnt.X + Hlf, CenPnt.Y + Hlf, CenPnt.Z), ColIdx, False)
        Edt.DrawVector(New Point3d(CenPnt.X - Hlf, CenPnt.Y + Hlf, CenPnt.Z), New Point3d(CenPnt.X + Hlf, CenPnt.Y - Hlf, CenPnt.Z), ColIdx, False)
    End Sub

#End Region

#Region "Picking"

    ''' <summary>Object snap of the given mode ("_end", "_mid", "_nea" ...) at a WCS point; the host works in WCS.</summary>
    Public Function GetOsnap(ByVal Edt As Editor, ByVal PikPnt As Point3d, ByVal SnpMod As String, ByVal UseWcs As Boolean) As Point3d
        Return Edt.Snap(SnpMod, PikPnt)
    End Function

    ''' <summary>Moves the selection from the base point to a picked second point; False when no point is given.</summary>
    Public Function DragMove(ByVal Edt As Editor, ByVal SelSet As SelectionSet, ByVal BasPnt As Point3d) As Boolean
        Dim PntOpt As New PromptPointOptions(vbLf & "Specify second point:") With {.BasePoint = BasPnt, .UseBasePoint = True}
        Dim PntRes As PromptPointResult = Edt.GetPoint(PntOpt)
        If PntRes.Status <> PromptStatus.OK Then Return False
        Dim MovMat As Matrix3d = Matrix3d.Displacement(PntRes.Value - BasPnt)
        For Each EntOid As ObjectId In SelSet.GetObjectIds
            CType(EntOid.GetObject(OpenMode.ForWrite), Entity).TransformBy(MovMat)
        Next
        Return True
    End Function

#End Region

#Region "Views"

    ''' <summary>Corners of the current view: lower left, upper left, upper right, lower right.</summary>
    Public Function CurrWindow(ByVal Edt As Editor) As List(Of Point3d)
        Dim CurVue As ViewTableRecord = Edt.GetCurrentView
        Dim Cen As Point2d = CurVue.CenterPoint, Hwd As Double = CurVue.Width / 2, Hht As Double = CurVue.Height / 2
        Return New List(Of Point3d) From {New Point3d(Cen.X - Hwd, Cen.Y - Hht, 0), New Point3d(Cen.X - Hwd, Cen.Y + Hht, 0),
                                          New Point3d(Cen.X + Hwd, Cen.Y + Hht, 0), New Point3d(Cen.X + Hwd, Cen.Y - Hht, 0)}
    End Function

    Public Function CurrExtents(ByVal Edt As Editor) As Extents3d
        Dim WrkExt As New Extents3d
        For Each CorPnt As Point3d In CurrWindow(Edt) : WrkExt.AddPoint(CorPnt) : Next
        Return WrkExt
    End Function

    ''' <summary>
    ''' Centre and size of a view of the given aspect (width / height) that shows the window with a
    ''' margin, a fraction of the window's size, on each side.
    ''' </summary>
    Private Sub FitView(ByVal MinPnt As Point3d, ByVal MaxPnt As Point3d, ByVal MrgFac As Double, ByVal AspRat As Double, ByRef CenPnt As Point2d, ByRef HgtVal As Double, ByRef WidVal As Double)
        WidVal = Math.Max(Math.Abs(MaxPnt.X - MinPnt.X), 0.000001) * (1 + 2 * MrgFac)
        HgtVal = Math.Max(Math.Abs(MaxPnt.Y - MinPnt.Y), 0.000001) * (1 + 2 * MrgFac)
        If WidVal / HgtVal > AspRat Then HgtVal = WidVal / AspRat Else WidVal = HgtVal * AspRat
        CenPnt = New Point2d((MinPnt.X + MaxPnt.X) / 2, (MinPnt.Y + MaxPnt.Y) / 2)
    End Sub

    Public Sub ZoomWindow(ByVal Edt As Editor, ByVal MinPnt As Point3d, ByVal MaxPnt As Point3d, ByVal MrgFac As Single)
        Dim CurVue As ViewTableRecord = Edt.GetCurrentView, CenPnt As Point2d, HgtVal, WidVal As Double
        FitView(MinPnt, MaxPnt, MrgFac, CurVue.Width / CurVue.Height, CenPnt, HgtVal, WidVal)
        CurVue.CenterPoint = CenPnt : CurVue.Height = HgtVal : CurVue.Width = WidVal
        Edt.SetCurrentView(CurVue)
    End Sub

    ''' <summary>Extents of the entities in a space, or Nothing when it holds none with extents.</summary>
    Private Function SpaceExtents(ByVal Dbs As Database, ByVal SpcOid As ObjectId) As Extents3d?
        Dim WrkExt As New Extents3d, HasExt As Boolean = False
        Using Trn As Transaction = Dbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In CType(Trn.GetObject(SpcOid, OpenMode.ForRead), BlockTableRecord)
                Dim WrkEnt As Entity = TryCast(Trn.GetObject(EntOid, OpenMode.ForRead), Entity)
                If WrkEnt Is Nothing Then Continue For
                Try
                    WrkExt.AddExtents(WrkEnt.GeometricExtents) : HasExt = True
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                End Try
            Next
            Trn.Commit()
        End Using
        Return If(HasExt, WrkExt, CType(Nothing, Extents3d?))
    End Function

    ''' <summary>Zooms the editor's view to the extents of the current space.</summary>
    Public Sub ZoomExtents(ByVal Edt As Editor)
        Dim SpcExt As Extents3d? = SpaceExtents(Edt.Document.Database, Edt.Document.Database.CurrentSpaceId)
        If SpcExt.HasValue Then ZoomWindow(Edt, SpcExt.Value.MinPoint, SpcExt.Value.MaxPoint, 0)
    End Sub

    ''' <summary>Sets a drawing's active viewport to the extents of model space, so it opens zoomed to them.</summary>
    <Extension()> Public Sub ZoomExtents(ByVal Dbs As Database)
        Dim SpcExt As Extents3d? = SpaceExtents(Dbs, SymbolUtilityServices.GetBlockModelSpaceId(Dbs))
        If Not SpcExt.HasValue Then Exit Sub
        Using Trn As Transaction = Dbs.TransactionManager.StartTransaction
            Dim VptTbl As ViewportTable = Trn.GetObject(Dbs.ViewportTableId, OpenMode.ForRead)
            Dim VptRec As ViewportTableRecord = Trn.GetObject(VptTbl("*Active"), OpenMode.ForWrite)
            Dim CenPnt As Point2d, HgtVal, WidVal As Double
            FitView(SpcExt.Value.MinPoint, SpcExt.Value.MaxPoint, 0, VptRec.Width / VptRec.Height, CenPnt, HgtVal, WidVal)
            VptRec.CenterPoint = CenPnt : VptRec.Height = HgtVal : VptRec.Width = WidVal
            Trn.Commit()
        End Using
    End Sub

#End Region

End Module
