Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>External references of the active drawing: their files, path types, layers and the unused ones.</summary>
Public Module XrfCmdUtils

    ''' <summary>Names of the external references of the drawing, sorted.</summary>
    Public Function XrefNames(ByVal Dbs As Database) As List(Of String)
        ' Keeps only names whose block record is flagged as coming from an external reference,
        ' dropping ordinary blocks.
        Return SupExtDatabase.BlockList(Dbs, False, True).Where(Function(n) SupExtDatabase.BlockRecByName(Dbs, n, OpenMode.ForRead).IsFromExternalReference).ToList
    End Function

    ''' <summary>The full file name of a reference; a relative or bare path is taken from the folder of the drawing DwgNam.</summary>
    Public Function XrefFile(ByVal XrfPth As String, ByVal DwgNam As String) As String
        ' A rooted path is returned as saved, without checking that the file exists.
        If Path.IsPathRooted(XrfPth) Then Return XrfPth
        ' Relative parts are resolved against the drawing's folder: "..\x\a.dwg" with drawing
        ' "C:\p\q\d.dwg" gives "C:\p\x\a.dwg", and "a.dwg" gives "C:\p\q\a.dwg".
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(DwgNam), XrfPth))
    End Function

    ''' <summary>The full file name of the named reference of the active drawing.</summary>
    Public Function XrefFile(ByVal XrfNam As String) As String
        ' The active drawing's file name is the base for relative saved paths.
        Return XrefFile(SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, XrfNam, OpenMode.ForRead).PathName, SupExtEditor.ActEdt.Document.Name)
    End Function

    ''' <summary>Sets the saved path of every reference to Full, Relative (to the drawing's folder) or None (file name only).</summary>
    Public Sub ChangePathType()
        Dim Edt As Editor = SupExtEditor.ActEdt
        Dim KeyOpt As New PromptKeywordOptions(vbLf & "DS> Path Type:")
        KeyOpt.Keywords.Add("Full") : KeyOpt.Keywords.Add("Relative") : KeyOpt.Keywords.Add("None")
        ' Pressing Enter takes Relative.
        KeyOpt.Keywords.Default = "Relative"
        Dim KeyRes As PromptResult = Edt.GetKeywords(KeyOpt)
        ' A cancelled prompt changes nothing.
        If KeyRes.Status <> PromptStatus.OK Then Exit Sub
        Dim DwgDir As String = Path.GetDirectoryName(Edt.Document.Name)
        Dim ChgQty As Integer = 0
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each XrfNam As String In XrefNames(SupExtDatabase.ActDbs)
                Dim BlkRec As BlockTableRecord = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, XrfNam, OpenMode.ForWrite)
                ' The current saved path is resolved to a full one first, so any path type can be
                ' converted to any other; Full keeps this value unchanged.
                Dim FulPth As String = XrefFile(BlkRec.PathName, Edt.Document.Name), NewPth As String = FulPth
                If KeyRes.StringResult = "None" Then
                    NewPth = Path.GetFileName(FulPth)
                ElseIf KeyRes.StringResult = "Relative" Then
                    ' A file on another drive has no relative path and keeps its full one.
                    Dim RelUri As Uri = New Uri(DwgDir & Path.DirectorySeparatorChar).MakeRelativeUri(New Uri(FulPth))
                    ' The base folder above ends in a separator so its last part counts as a
                    ' folder; the relative URI is escaped (spaces as %20) with forward slashes, so
                    ' it is unescaped and turned back: "C:\p\q\" to "C:\p\x\a.dwg" gives
                    ' "..\x\a.dwg".
                    If Not RelUri.IsAbsoluteUri Then NewPth = Uri.UnescapeDataString(RelUri.ToString).Replace("/"c, Path.DirectorySeparatorChar)
                    ' A file in or below the drawing's folder gets a ".\" prefix: "a.dwg" becomes
                    ' ".\a.dwg".
                    If Not RelUri.IsAbsoluteUri AndAlso Not NewPth.StartsWith("..") Then NewPth = "." & Path.DirectorySeparatorChar & NewPth
                End If
                ' Only changed paths are written and counted.
                If NewPth <> BlkRec.PathName Then BlkRec.PathName = NewPth : ChgQty += 1
            Next
            Trn.Commit()
        End Using
        SupExtEditor.EchoString(Edt, "DS> " & ChgQty & " Reference Path(s) Changed to " & KeyRes.StringResult)
    End Sub

    ''' <summary>Compares the layers of the drawing with those of the file of a picked reference.</summary>
    Public Sub LayerCompare()
        Dim Edt As Editor = SupExtEditor.ActEdt
        Dim EntOpt As New PromptEntityOptions(vbLf & "Select external reference: ")
        EntOpt.SetRejectMessage(vbLf & "Not a block reference!")
        ' Exact class match: only BlockReference itself is allowed, not types derived from it.
        EntOpt.AddAllowedClass(GetType(BlockReference), True)
        Dim EntRes As PromptEntityResult = Edt.GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim HstLay As Dictionary(Of String, String), XrfLay As Dictionary(Of String, String), XrfNam As String
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim BlkRec As BlockTableRecord = CType(CType(EntRes.ObjectId.GetObject(OpenMode.ForRead), BlockReference).BlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord)
            ' Exit Sub inside Using still disposes the transaction.
            If Not BlkRec.IsFromExternalReference Then SupExtEditor.EchoString(Edt, "DS> Not an External Reference!") : Exit Sub
            XrfNam = BlkRec.Name
            ' Host layers are read before the transaction ends; the reference file is read
            ' afterwards in its own database.
            HstLay = LayerProps(SupExtDatabase.ActDbs)
        End Using
        Dim XrfFil As String = XrefFile(XrfNam)
        If Not File.Exists(XrfFil) Then SupExtEditor.EchoString(Edt, "DS> Reference File Not Found: " & XrfFil) : Exit Sub
        ' The side database is disposed once its layers are copied into the dictionary.
        Using XrfDbs As Database = DwgSideDb.ReadDwg(XrfFil)
            XrfLay = LayerProps(XrfDbs)
        End Using
        SupExtEditor.EchoString(Edt, "DS> Only in Drawing: " & String.Join(", ", HstLay.Keys.Where(Function(k) Not XrfLay.ContainsKey(k))))
        SupExtEditor.EchoString(Edt, "DS> Only in " & XrfNam & ": " & String.Join(", ", XrfLay.Keys.Where(Function(k) Not HstLay.ContainsKey(k))))
        ' Each differing layer shows the host value then the reference value, as "WALL (1
        ' Continuous / 3 DASHED)".
        SupExtEditor.EchoString(Edt, "DS> Different: " & String.Join(", ", HstLay.Keys.Where(Function(k) XrfLay.ContainsKey(k) AndAlso XrfLay(k) <> HstLay(k)).Select(Function(k) k & " (" & HstLay(k) & " / " & XrfLay(k) & ")")))
    End Sub

    ' Layer name -> "colour linetype" of the drawing's own layers.
    Private Function LayerProps(ByVal Dbs As Database) As Dictionary(Of String, String)
        ' Case-insensitive keys make layer names match across the two drawings, so "Wall" and
        ' "WALL" count as one layer.
        Dim LayDic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Using Trn As Transaction = Dbs.TransactionManager.StartTransaction
            For Each LayNam As String In SupExtDatabase.LayerList(Dbs, False)
                Dim LayRec As LayerTableRecord = CType(CType(Dbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)(LayNam).GetObject(OpenMode.ForRead), LayerTableRecord)
                ' Only the colour index and the linetype name are compared; other layer properties
                ' never make a layer differ.
                LayDic(LayNam) = LayRec.Color.ColorIndex & " " & CType(LayRec.LinetypeObjectId.GetObject(OpenMode.ForRead), LinetypeTableRecord).Name
            Next
        End Using
        ' The transaction above only reads and is disposed without Commit.
        Return LayDic
    End Function

    ''' <summary>Detaches the external references that no insert uses.</summary>
    Public Sub PurgeUnused()
        Dim PurQty As Integer = 0
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each XrfNam As String In XrefNames(SupExtDatabase.ActDbs)
                Dim BlkRec As BlockTableRecord = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, XrfNam, OpenMode.ForRead)
                ' Counts direct inserts only; with none, the reference is detached. XrefNames
                ' returned a list built before the loop, so detaching does not disturb the
                ' iteration.
                If BlkRec.GetBlockReferenceIds(True, False).Count = 0 Then SupExtDatabase.ActDbs.DetachXref(BlkRec.ObjectId) : PurQty += 1
            Next
            ' Commit keeps the detachments made inside the transaction.
            Trn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & PurQty & " Unused Reference(s) Detached")
    End Sub

End Module
