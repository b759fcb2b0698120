Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Compares two drawings in detail: their symbol table records, summary properties and objects (by handle, so
''' two revisions of one drawing line up), and lists what only one holds and what differs.
''' </summary>
Public Class DwgCompDetail
    ''' <summary>
    ''' Settings section under "ToolPac" where the two file boxes are kept between sessions;
    ''' DwgCompMulti keeps its own boxes under a different key.
    ''' </summary>
    Private ObjKey As String = "DwgCmpDet"

    ''' <summary>
    ''' Restores the paths that FormClosing saved, defaulting to empty, so a first box that was left
    ''' empty again stands for the current drawing.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        FilOne.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "FilOne", "")
        FilTwo.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "FilTwo", "")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FilOne", FilOne.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FilTwo", FilTwo.Text)
    End Sub

    ''' <summary>
    ''' One handler serves both browse buttons, and the sender decides which box receives the chosen
    ''' path.
    ''' </summary>
    Private Sub Browse_Click(sender As Object, e As EventArgs) Handles BrwOne.Click, BrwTwo.Click
        DwgSideDb.BrowseDwg(If(sender Is BrwOne, FilOne, FilTwo))
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' The list is cleared before the checks, so a missing file leaves an empty list rather
        ' than the previous results.
        ResLst.Items.Clear()
        ' An empty first box stands for the current drawing as it is now, saved or not.
        If Not File.Exists(FilTwo.Text) OrElse (GenStrings.IsValid(FilOne.Text) AndAlso Not File.Exists(FilOne.Text)) Then
            MsgBox("Drawing File Missing!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        End If
        ' Both sides are signed with ByHnd True, so each object is matched by its handle rather
        ' than counted by type and layer.
        Dim SigOne = If(GenStrings.IsValid(FilOne.Text), FileSig(FilOne.Text, True), Signature(SupExtDatabase.ActDbs, True))
        ' The two names only label the "Only in" lines, and an empty first box is labelled
        ' "Current".
        Dim DifLst = Differences(SigOne, FileSig(FilTwo.Text, True), If(GenStrings.IsValid(FilOne.Text), Path.GetFileName(FilOne.Text), "Current"), Path.GetFileName(FilTwo.Text))
        ResLst.Items.AddRange(DifLst.ToArray)
        ResMsg.Text = DifLst.Count & " Difference(s)"
    End Sub

    ''' <summary>The signature of a drawing file.</summary>
    Friend Shared Function FileSig(ByVal DwgFil As String, ByVal ByHnd As Boolean) As Dictionary(Of String, String)
        ' The side database is disposed as soon as the signature is built, which is possible
        ' because the dictionary holds only strings and nothing from the database.
        Using DwgDat As Database = DwgSideDb.ReadDwg(DwgFil)
            Return Signature(DwgDat, ByHnd)
        End Using
    End Function

    ''' <summary>
    ''' What a drawing holds, key to description: the records of its tables, its summary properties and the objects of
    ''' its layouts, each by handle (ByHnd) or counted by type and layer.
    ''' </summary>
    Friend Shared Function Signature(ByVal DwgDat As Database, ByVal ByHnd As Boolean) As Dictionary(Of String, String)
        ' The OrdinalIgnoreCase comparer makes "Layer WALL" and "Layer Wall" one key, and
        ' Differences takes its union with the same comparer.
        Dim SigDic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' "0.####" rounds to four decimals and drops trailing zeros, so 12.500049 prints as "12.5"
        ' and shifts below 0.00005 do not show as changes.
        Dim PntTxt = Function(WrkPnt As Point3d) Format(WrkPnt.X, "0.####") & "," & Format(WrkPnt.Y, "0.####") & "," & Format(WrkPnt.Z, "0.####")
        ' The transaction only reads and is never committed, so disposing it leaves the drawing as
        ' it was.
        Using Trn As Transaction = DwgDat.TransactionManager.StartTransaction
            ' Each table id is paired with a key prefix, so records with the same name in
            ' different tables stay apart, for example "Text Style Standard" and "Dim Style
            ' Standard".
            For Each TblPar In {("Block", DwgDat.BlockTableId), ("Layer", DwgDat.LayerTableId), ("Linetype", DwgDat.LinetypeTableId), ("Text Style", DwgDat.TextStyleTableId),
                                ("Dim Style", DwgDat.DimStyleTableId), ("UCS", DwgDat.UcsTableId), ("View", DwgDat.ViewTableId)}
                For Each RecOid As ObjectId In CType(Trn.GetObject(TblPar.Item2, OpenMode.ForRead), SymbolTable)
                    Dim SymRec As SymbolTableRecord = CType(Trn.GetObject(RecOid, OpenMode.ForRead), SymbolTableRecord)
                    Dim RecTxt As String = ""
                    If TypeOf SymRec Is LayerTableRecord Then
                        ' A layer is described by its color index and lock state, for example
                        ' "Color 7, Locked", so a change of either marks the layer as Changed.
                        RecTxt = "Color " & CType(SymRec, LayerTableRecord).Color.ColorIndex & If(CType(SymRec, LayerTableRecord).IsLocked, ", Locked", "")
                    ElseIf TypeOf SymRec Is BlockTableRecord Then
                        Dim BlkRec As BlockTableRecord = CType(SymRec, BlockTableRecord)
                        ' Every block record gets its object count, whether or not it is a layout.
                        RecTxt = BlkRec.Cast(Of ObjectId).Count & " Object(s)"
                        ' Only layout blocks (model and paper spaces) have their objects listed
                        ' one by one; other block definitions are compared by count alone.
                        If BlkRec.IsLayout Then
                            For Each EntOid As ObjectId In BlkRec
                                Dim WrkEnt As Entity = CType(Trn.GetObject(EntOid, OpenMode.ForRead), Entity)
                                If ByHnd Then
                                    Dim ExtTxt As String = ""
                                    Try
                                        ' GeometricExtents can throw for an entity without
                                        ' extents; the empty Catch then leaves ExtTxt blank, so
                                        ' the object is still listed.
                                        ExtTxt = " " & PntTxt(WrkEnt.GeometricExtents.MinPoint) & " to " & PntTxt(WrkEnt.GeometricExtents.MaxPoint)
                                    Catch ex As Exception
                                    End Try
                                    ' A handle is unique within a drawing, so keys never collide
                                    ' across layouts, for example "Object 2F" maps to "Line on
                                    ' Walls 0,0,0 to 10,5,0".
                                    SigDic("Object " & WrkEnt.Handle.ToString) = WrkEnt.GetType.Name & " on " & WrkEnt.Layer & ExtTxt
                                Else
                                    ' In count mode the key also carries the layout name, and the
                                    ' value is a running count kept as text: the third Line on
                                    ' Walls in model space makes that key read "3".
                                    Dim EntKey As String = "Objects " & WrkEnt.GetType.Name & " on " & WrkEnt.Layer & " in " & BlkRec.Name
                                    SigDic(EntKey) = (If(SigDic.ContainsKey(EntKey), CInt(SigDic(EntKey)), 0) + 1).ToString
                                End If
                            Next
                        End If
                    End If
                    ' The record's own entry is written after its objects; records of tables other
                    ' than layers and blocks get an empty description.
                    SigDic(TblPar.Item1 & " " & SymRec.Name) = RecTxt
                Next
            Next
        End Using
        ' Only properties that IsValid accepts are added, so a blank title in one drawing and no
        ' title in the other compare as equal.
        Dim SumInf As New DatabaseSummaryInfoBuilder(DwgDat.SummaryInfo)
        For Each PrpPar In {("Title", SumInf.Title), ("Subject", SumInf.Subject), ("Author", SumInf.Author), ("Keywords", SumInf.Keywords), ("Comments", SumInf.Comments)}
            If GenStrings.IsValid(PrpPar.Item2) Then SigDic("Property " & PrpPar.Item1) = PrpPar.Item2
        Next
        Return SigDic
    End Function

    ''' <summary>The keys only one signature holds and those whose descriptions differ, one line each.</summary>
    Friend Shared Function Differences(ByVal SigOne As Dictionary(Of String, String), ByVal SigTwo As Dictionary(Of String, String), ByVal NamOne As String, ByVal NamTwo As String) As List(Of String)
        Dim DifLst As New List(Of String)
        ' An empty description adds no parentheses, so a view record only in one drawing reads
        ' like "Only in A.dwg: View Front".
        Dim DesTxt = Function(DesStr As String) If(DesStr = "", "", " (" & DesStr & ")")
        ' The union visits each key once, with the keys of SigOne first, and this order is the
        ' order of the result.
        For Each SigKey As String In SigOne.Keys.Union(SigTwo.Keys, StringComparer.OrdinalIgnoreCase)
            If Not SigTwo.ContainsKey(SigKey) Then
                DifLst.Add("Only in " & NamOne & ": " & SigKey & DesTxt(SigOne(SigKey)))
            ElseIf Not SigOne.ContainsKey(SigKey) Then
                DifLst.Add("Only in " & NamTwo & ": " & SigKey & DesTxt(SigTwo(SigKey)))
            ElseIf SigOne(SigKey) <> SigTwo(SigKey) Then
                ' Both descriptions are shown side by side, for example "Changed: Layer Walls
                ' (Color 7 | Color 1, Locked)".
                DifLst.Add("Changed: " & SigKey & " (" & SigOne(SigKey) & " | " & SigTwo(SigKey) & ")")
            End If
        Next
        Return DifLst
    End Function

End Class
