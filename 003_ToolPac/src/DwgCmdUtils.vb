Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Drawing commands: collections (lists of the open drawings, kept in a file or as the quick
''' collection, then opened again or attached as external references) and the drawing properties
''' (the summary fields and custom properties) set, copied, exported and imported.
''' </summary>
Partial Public Module DwgCmdUtils

#Region "Collections"

    Private Const ColFlt As String = "Drawing Collection (*.col)|*.col"

    ''' <summary>Full names of the open drawings that have a file, in the order they were opened.</summary>
    Private Function ColDrawings() As List(Of String)
        Dim DwgLst As New List(Of String)
        For Each WrkDoc As Document In Core.Application.DocumentManager
            If WrkDoc.IsNamedDrawing Then DwgLst.Add(WrkDoc.Name)
        Next
        Return DwgLst
    End Function

    ''' <summary>The drawing names of a collection file the user selects (Nothing when cancelled).</summary>
    Private Function ColPick() As List(Of String)
        Using OpnDlg As New OpenFileDialog With {.Filter = ColFlt, .Title = "Select Collection File"}
            If OpnDlg.ShowDialog <> DialogResult.OK Then Return Nothing
            Return File.ReadAllLines(OpnDlg.FileName).Select(Function(DwgNam) DwgNam.Trim).Where(Function(DwgNam) DwgNam <> "").ToList
        End Using
    End Function

    ''' <summary>Opens the listed drawings; one already open or missing is reported and skipped.</summary>
    Private Sub ColOpen(ByVal DwgLst As IEnumerable(Of String))
        Dim Edt As Editor = SupExtEditor.ActEdt
        Dim OpnLst As List(Of String) = ColDrawings()
        Dim OpnQty As Integer = 0
        For Each DwgNam As String In DwgLst
            If OpnLst.Contains(DwgNam, StringComparer.OrdinalIgnoreCase) Then
                SupExtEditor.EchoString(Edt, "DS> Skipped, already open: " & DwgNam)
            ElseIf Not File.Exists(DwgNam) Then
                SupExtEditor.EchoString(Edt, "DS> Skipped, drawing missing: " & DwgNam)
            Else
                SupExtEditor.DwgOpen(Edt, DwgNam, False)
                OpnQty += 1
            End If
        Next
        SupExtEditor.EchoString(Edt, "DS> " & OpnQty & " drawing(s) opened.")
    End Sub

    ''' <summary>Writes the open drawings that have a file to a collection file, one full name a line.</summary>
    Public Sub CollectionSave()
        Dim Edt As Editor = SupExtEditor.ActEdt
        Dim DwgLst As List(Of String) = ColDrawings()
        If DwgLst.Count = 0 Then SupExtEditor.EchoString(Edt, "DS> No saved drawing is open.") : Exit Sub
        Using SavDlg As New SaveFileDialog With {.Filter = ColFlt, .Title = "Specify Collection File"}
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            File.WriteAllLines(SavDlg.FileName, DwgLst)
            SupExtEditor.EchoString(Edt, "DS> " & DwgLst.Count & " drawing(s) saved in " & SavDlg.FileName)
        End Using
    End Sub

    ''' <summary>Opens the drawings of a collection file.</summary>
    Public Sub CollectionLoad()
        Dim DwgLst As List(Of String) = ColPick()
        If DwgLst IsNot Nothing Then ColOpen(DwgLst)
    End Sub

    ''' <summary>Keeps the open drawings that have a file as the quick collection, without asking.</summary>
    Public Sub CollectionQuickSave()
        Dim Edt As Editor = SupExtEditor.ActEdt
        Dim DwgLst As List(Of String) = ColDrawings()
        If DwgLst.Count = 0 Then SupExtEditor.EchoString(Edt, "DS> No saved drawing is open.") : Exit Sub
        GenRegistry.RegPutValue("ToolPac", "DwgColQui", "DwgLst", String.Join("|", DwgLst))
        SupExtEditor.EchoString(Edt, "DS> " & DwgLst.Count & " drawing(s) kept as the quick collection.")
    End Sub

    ''' <summary>Opens the drawings of the quick collection again.</summary>
    Public Sub CollectionQuickLoad()
        Dim DwgStr As String = GenRegistry.RegGetValue("ToolPac", "DwgColQui", "DwgLst", "")
        If DwgStr = "" Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No quick collection saved.") : Exit Sub
        ColOpen(DwgStr.Split("|"c))
    End Sub

    ''' <summary>
    ''' Attaches the drawings of a collection file as external references at the origin of the
    ''' current space, each named for its file. The drawing itself, missing files and names the
    ''' drawing already holds are reported and skipped.
    ''' </summary>
    Public Sub CollectionAttach()
        Dim DwgLst As List(Of String) = ColPick()
        If DwgLst Is Nothing Then Exit Sub
        Dim Edt As Editor = SupExtEditor.ActEdt
        Dim Dbs As Database = Edt.Document.Database
        Dim XrfQty As Integer = 0
        Using Trn As Transaction = Dbs.TransactionManager.StartTransaction
            Dim BlkTbl As BlockTable = Trn.GetObject(Dbs.BlockTableId, OpenMode.ForRead)
            For Each DwgNam As String In DwgLst
                Dim BlkNam As String = Path.GetFileNameWithoutExtension(DwgNam)
                If String.Equals(DwgNam, Edt.Document.Name, StringComparison.OrdinalIgnoreCase) Then
                    SupExtEditor.EchoString(Edt, "DS> Skipped, current drawing: " & DwgNam)
                ElseIf Not File.Exists(DwgNam) Then
                    SupExtEditor.EchoString(Edt, "DS> Skipped, drawing missing: " & DwgNam)
                ElseIf BlkTbl.Has(BlkNam) Then
                    SupExtEditor.EchoString(Edt, "DS> Skipped, block exists: " & BlkNam)
                Else
                    Dim XrfRef As New BlockReference(Point3d.Origin, Dbs.AttachXref(DwgNam, BlkNam))
                    SupExtEditor.ActSpc().AppendEntity(XrfRef)
                    Trn.AddNewlyCreatedDBObject(XrfRef, True)
                    XrfQty += 1
                End If
            Next
            Trn.Commit()
        End Using
        SupExtEditor.EchoString(Edt, "DS> " & XrfQty & " drawing(s) attached.")
    End Sub

#End Region

#Region "Drawing properties"

    Private Const PrpFlt As String = "Drawing Properties (*.prp)|*.prp"

    ''' <summary>The summary fields, in the order lists and files give them.</summary>
    Private ReadOnly PrpNam As String() = {"Title", "Subject", "Author", "Keywords", "Comments", "HyperlinkBase", "LastSavedBy", "RevisionNumber"}

    ''' <summary>The drawing's summary fields (Cus False), then its custom properties (Cus True).</summary>
    Public Function PropsRead(ByVal Dbs As Database) As List(Of (Nam As String, Val As String, Cus As Boolean))
        Dim SumBld As New DatabaseSummaryInfoBuilder(Dbs.SummaryInfo)
        Dim PrpLst As New List(Of (Nam As String, Val As String, Cus As Boolean))
        For Each SumNam As String In PrpNam
            PrpLst.Add((SumNam, CStr(CallByName(SumBld, SumNam, CallType.Get)), False))
        Next
        For Each CusEnt As DictionaryEntry In SumBld.CustomPropertyTable
            PrpLst.Add((CStr(CusEnt.Key), Convert.ToString(CusEnt.Value), True))
        Next
        Return PrpLst
    End Function

    ''' <summary>Sets the given properties in the drawing: summary fields by name, custom properties added or replaced.</summary>
    Public Sub PropsWrite(ByVal Dbs As Database, ByVal PrpLst As IEnumerable(Of (Nam As String, Val As String, Cus As Boolean)))
        Dim SumBld As New DatabaseSummaryInfoBuilder(Dbs.SummaryInfo)
        For Each PrpItm In PrpLst
            If PrpItm.Cus Then
                SumBld.CustomPropertyTable(PrpItm.Nam) = PrpItm.Val
            Else
                CallByName(SumBld, PrpItm.Nam, CallType.Let, PrpItm.Val)
            End If
        Next
        Dbs.SummaryInfo = SumBld.ToDatabaseSummaryInfo
    End Sub

    ''' <summary>
    ''' Properties as text: "Name=Value" lines, the custom ones after a "[Custom]" line. A line
    ''' break in a value is written as "\n".
    ''' </summary>
    Private Function PropsText(ByVal PrpLst As List(Of (Nam As String, Val As String, Cus As Boolean))) As String
        Dim PrpLin = Function(p As (Nam As String, Val As String, Cus As Boolean)) p.Nam & "=" & p.Val.Replace(vbCrLf, "\n").Replace(vbLf, "\n")
        Dim LinLst As List(Of String) = PrpLst.Where(Function(p) Not p.Cus).Select(PrpLin).ToList
        LinLst.Add("[Custom]")
        LinLst.AddRange(PrpLst.Where(Function(p) p.Cus).Select(PrpLin))
        Return String.Join(vbCrLf, LinLst)
    End Function

    ''' <summary>Properties from such text; a line before "[Custom]" that names no summary field is dropped.</summary>
    Public Function PropsParse(ByVal PrpTxt As String) As List(Of (Nam As String, Val As String, Cus As Boolean))
        Dim PrpLst As New List(Of (Nam As String, Val As String, Cus As Boolean))
        Dim IsCus As Boolean = False
        For Each TxtLin As String In PrpTxt.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If TxtLin.Trim.Equals("[Custom]", StringComparison.OrdinalIgnoreCase) Then IsCus = True : Continue For
            Dim EqlPos As Integer = TxtLin.IndexOf("="c)
            If EqlPos < 1 Then Continue For
            Dim KeyNam As String = TxtLin.Substring(0, EqlPos).Trim
            If Not IsCus Then KeyNam = PrpNam.FirstOrDefault(Function(n) n.Equals(KeyNam, StringComparison.OrdinalIgnoreCase))
            If KeyNam IsNot Nothing Then PrpLst.Add((KeyNam, TxtLin.Substring(EqlPos + 1).Replace("\n", vbCrLf), IsCus))
        Next
        Return PrpLst
    End Function

    ''' <summary>
    ''' Sets the active drawing's properties at the command line, one after another until Enter:
    ''' a summary field by keyword, or a custom property by name. Enter at the value keeps it.
    ''' </summary>
    Public Sub PropsCommand()
        Dim Edt As Editor = SupExtEditor.ActEdt
        Dim Dbs As Database = Edt.Document.Database
        Dim KeyLst As String() = {"Title", "Subject", "Author", "Keywords", "Comments", "Hyperlink", "Lastsavedby", "Revision", "Custom"}
        Do
            Dim KeyOpt As New PromptKeywordOptions(vbLf & "DS> Property to set:") With {.AllowNone = True}
            For Each KeyWrd As String In KeyLst : KeyOpt.Keywords.Add(KeyWrd) : Next
            Dim KeyRes As PromptResult = Edt.GetKeywords(KeyOpt)
            If KeyRes.Status <> PromptStatus.OK Then Exit Sub
            Dim KeyIdx As Integer = Array.IndexOf(KeyLst, KeyRes.StringResult)
            Dim IsCus As Boolean = KeyIdx = PrpNam.Length
            Dim KeyNam As String = If(IsCus, "", PrpNam(KeyIdx))
            If IsCus Then
                Dim NamRes As PromptResult = Edt.GetString(New PromptStringOptions(vbLf & "DS> Custom property name:") With {.AllowSpaces = True})
                If NamRes.Status <> PromptStatus.OK Then Exit Sub
                KeyNam = NamRes.StringResult.Trim
                If KeyNam = "" Then SupExtEditor.EchoString(Edt, "DS> A custom property needs a name.") : Continue Do
            End If
            Dim CurVal As String = PropsRead(Dbs).Where(Function(p) p.Cus = IsCus AndAlso p.Nam = KeyNam).Select(Function(p) p.Val).FirstOrDefault
            Dim ValRes As PromptResult = Edt.GetString(New PromptStringOptions(vbLf & "DS> Value of " & KeyNam & ":") With {.AllowSpaces = True, .DefaultValue = If(CurVal, "")})
            If ValRes.Status <> PromptStatus.OK Then Exit Sub
            PropsWrite(Dbs, {(KeyNam, ValRes.StringResult, IsCus)})
            SupExtEditor.EchoString(Edt, "DS> " & KeyNam & " = " & ValRes.StringResult)
        Loop
    End Sub

    ''' <summary>Keeps the active drawing's properties and name for DwgPrpPst.</summary>
    Public Sub PropsCopy()
        Dim Edt As Editor = SupExtEditor.ActEdt
        Dim PrpLst = PropsRead(Edt.Document.Database)
        GenRegistry.RegPutValue("ToolPac", "DwgPrpCpy", "PrpTxt", PropsText(PrpLst))
        GenRegistry.RegPutValue("ToolPac", "DwgPrpCpy", "DwgNam", Edt.Document.Name)
        SupExtEditor.EchoString(Edt, "DS> " & PrpLst.Count & " properties copied.")
    End Sub

    ''' <summary>The properties PropsCopy kept (empty when none were copied).</summary>
    Public Function PropsCopied() As List(Of (Nam As String, Val As String, Cus As Boolean))
        Return PropsParse(GenRegistry.RegGetValue("ToolPac", "DwgPrpCpy", "PrpTxt", ""))
    End Function

    ''' <summary>Writes the active drawing's properties to a properties file.</summary>
    Public Sub PropsExport()
        Dim Edt As Editor = SupExtEditor.ActEdt
        Using SavDlg As New SaveFileDialog With {.Filter = PrpFlt, .Title = "Specify Properties File", .FileName = Path.GetFileNameWithoutExtension(Edt.Document.Name)}
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            File.WriteAllText(SavDlg.FileName, PropsText(PropsRead(Edt.Document.Database)))
            SupExtEditor.EchoString(Edt, "DS> Properties exported to " & SavDlg.FileName)
        End Using
    End Sub

    ''' <summary>Sets the properties a properties file lists in the active drawing; others stay as they are.</summary>
    Public Sub PropsImport()
        Dim Edt As Editor = SupExtEditor.ActEdt
        Using OpnDlg As New OpenFileDialog With {.Filter = PrpFlt, .Title = "Select Properties File"}
            If OpnDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim PrpLst = PropsParse(File.ReadAllText(OpnDlg.FileName))
            If PrpLst.Count = 0 Then SupExtEditor.EchoString(Edt, "DS> No properties found in " & OpnDlg.FileName) : Exit Sub
            PropsWrite(Edt.Document.Database, PrpLst)
            SupExtEditor.EchoString(Edt, "DS> " & PrpLst.Count & " properties imported.")
        End Using
    End Sub

#End Region

End Module
