Imports System.Drawing.Drawing2D
Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Windows metafiles (WMF) of entity outlines. Export writes every entity as polylines: curves
''' are sampled and text is traced as glyph outlines. Import reads the polylines, polygons and
''' lines of a metafile back as drawing polylines.
''' </summary>
Public Module GenMetafile

    ''' <summary>
    ''' Writes the outlines of the entities to a metafile whose larger side is 10000 units, Y down
    ''' from the upper-left corner of their extents. An existing file is replaced only when OvrWrt
    ''' is True. False when nothing was written.
    ''' </summary>
    Public Function ExportWMF(ByVal EntOids As List(Of ObjectId), ByVal FilNam As String, ByVal OvrWrt As Boolean) As Boolean
        If File.Exists(FilNam) AndAlso Not OvrWrt Then Return False
        Dim PlyLst As New List(Of List(Of Point3d))
        For Each EntOid As ObjectId In EntOids
            AddOutlines(EntOid.GetObject(OpenMode.ForRead), PlyLst)
        Next
        PlyLst.RemoveAll(Function(PlyPnt) PlyPnt.Count < 2)
        If PlyLst.Count = 0 Then Return False
        Dim AllPnt As List(Of Point3d) = PlyLst.SelectMany(Function(PlyPnt) PlyPnt).ToList
        Dim MinX As Double = AllPnt.Min(Function(P) P.X), MaxY As Double = AllPnt.Max(Function(P) P.Y)
        Dim ExtWid As Double = AllPnt.Max(Function(P) P.X) - MinX, ExtHgt As Double = MaxY - AllPnt.Min(Function(P) P.Y)
        Dim SclFac As Double = 10000 / Math.Max(Math.Max(ExtWid, ExtHgt), 0.000000001)
        Dim WinWid As Short = CShort(Math.Round(ExtWid * SclFac)), WinHgt As Short = CShort(Math.Round(ExtHgt * SclFac))
        ' Records first, so the header can give the total and the largest record size in words.
        Dim RecLst As New List(Of Short())
        For Each PlyPnt As List(Of Point3d) In PlyLst
            Dim RecPrm As New List(Of Short) From {CShort(PlyPnt.Count)}
            For Each PlyVer As Point3d In PlyPnt
                RecPrm.Add(CShort(Math.Round((PlyVer.X - MinX) * SclFac)))
                RecPrm.Add(CShort(Math.Round((MaxY - PlyVer.Y) * SclFac)))
            Next
            RecLst.Add(RecPrm.ToArray)
        Next
        Using BinWrt As New BinaryWriter(File.Create(FilNam))
            ' Placeable header: key, bounds, units per inch and the XOR checksum of its first ten words.
            Dim PlcHdr() As UShort = {&HCDD7US, &H9AC6US, 0, 0, 0, CUShort(WinWid), CUShort(WinHgt), 1000, 0, 0}
            For Each HdrWrd As UShort In PlcHdr : BinWrt.Write(HdrWrd) : Next
            BinWrt.Write(PlcHdr.Aggregate(Function(A, B) A Xor B))
            ' Metafile header: in memory, 9 words, version 3.0, total words, no objects, largest record.
            BinWrt.Write(1US) : BinWrt.Write(9US) : BinWrt.Write(&H300US)
            BinWrt.Write(CUInt(9 + 5 + 5 + 3 + RecLst.Sum(Function(R) 3 + R.Length)))
            BinWrt.Write(0US) : BinWrt.Write(CUInt(3 + RecLst.Max(Function(R) R.Length))) : BinWrt.Write(0US)
            WriteRecord(BinWrt, &H20B, {0S, 0S})                 ' SETWINDOWORG y, x
            WriteRecord(BinWrt, &H20C, {WinHgt, WinWid})         ' SETWINDOWEXT y, x
            For Each RecPrm As Short() In RecLst
                WriteRecord(BinWrt, &H325, RecPrm)               ' POLYLINE count, x, y ...
            Next
            WriteRecord(BinWrt, 0, {})                           ' EOF
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Adds the polylines, polygons, polypolygons and lines of a metafile to the block record as
    ''' polylines, with the metafile's Y axis turned up (its upper-left corner at the origin), and
    ''' returns their ids. Other records are passed over.
    ''' </summary>
    Public Function ImportWMF(ByVal BlkRec As BlockTableRecord, ByVal FilNam As String) As List(Of ObjectId)
        Dim RetLst As New List(Of ObjectId)
        Dim WmfByt() As Byte = File.ReadAllBytes(FilNam)
        Dim BytPos As Integer = If(BitConverter.ToUInt32(WmfByt, 0) = &H9AC6CDD7UI, 22, 0)
        BytPos += 2 * BitConverter.ToUInt16(WmfByt, BytPos + 2)
        Dim OrgX As Integer = 0, OrgY As Integer = 0
        Dim CurPnt As New Point2d
        Dim AddPly As Action(Of List(Of Point2d), Boolean) = _
            Sub(PlyPnt As List(Of Point2d), IsClo As Boolean)
                Dim NewPly As New Polyline
                NewPly.SetDatabaseDefaults(BlkRec.Database)
                For VerCnt As Integer = 0 To PlyPnt.Count - 1
                    NewPly.AddVertexAt(VerCnt, PlyPnt(VerCnt), 0, 0, 0)
                Next
                NewPly.Closed = IsClo
                RetLst.Add(BlkRec.AppendEntity(NewPly))
                BlkRec.Database.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(NewPly, True)
            End Sub
        Do While BytPos + 6 <= WmfByt.Length
            Dim RecPos As Integer = BytPos
            Dim RecSiz As Long = 2L * BitConverter.ToUInt32(WmfByt, RecPos)
            Dim RecFun As Integer = BitConverter.ToUInt16(WmfByt, RecPos + 4)
            ' Parameter words after the size and function; points as x, y pairs from a word on.
            Dim PrmWrd As Func(Of Integer, Integer) = Function(WrdIdx) BitConverter.ToInt16(WmfByt, RecPos + 6 + 2 * WrdIdx)
            Dim PntLst As Func(Of Integer, Integer, List(Of Point2d)) = _
                Function(WrdIdx, PntCnt) Enumerable.Range(0, PntCnt).Select(Function(I) _
                    New Point2d(PrmWrd(WrdIdx + 2 * I) - OrgX, OrgY - PrmWrd(WrdIdx + 2 * I + 1))).ToList
            Select Case RecFun
                Case 0 : Exit Do
                Case &H20B : OrgY = PrmWrd(0) : OrgX = PrmWrd(1)
                Case &H214 : CurPnt = New Point2d(PrmWrd(1) - OrgX, OrgY - PrmWrd(0))
                Case &H213
                    Dim EndPnt As New Point2d(PrmWrd(1) - OrgX, OrgY - PrmWrd(0))
                    AddPly(New List(Of Point2d)({CurPnt, EndPnt}), False)
                    CurPnt = EndPnt
                Case &H325, &H324 : AddPly(PntLst(1, PrmWrd(0)), RecFun = &H324)
                Case &H538
                    Dim WrdIdx As Integer = 1 + PrmWrd(0)
                    For PlyCnt As Integer = 1 To PrmWrd(0)
                        AddPly(PntLst(WrdIdx, PrmWrd(PlyCnt)), True)
                        WrdIdx += 2 * PrmWrd(PlyCnt)
                    Next
            End Select
            If RecSiz < 6 Then Exit Do
            BytPos += CInt(RecSiz)
        Loop
        Return RetLst
    End Function

    ''' <summary>
    ''' The entity's outlines as point lists: lines, sampled curves and polylines, traced text,
    ''' and the pieces of whatever explodes. Entities that do none of these add nothing.
    ''' </summary>
    Private Sub AddOutlines(ByVal WrkEnt As Entity, ByVal PlyLst As List(Of List(Of Point3d)))
        If TypeOf WrkEnt Is DBText Then
            Dim WrkTxt As DBText = WrkEnt
            AddGlyphs(WrkTxt.TextString, WrkTxt.Position, WrkTxt.Height, WrkTxt.Rotation, PlyLst)
        ElseIf TypeOf WrkEnt Is MText Then
            ' Lines run down from the location, taken as the top left, 5/3 of the height apart.
            Dim WrkMtx As MText = WrkEnt
            Dim LinVec As New Vector3d(Math.Sin(WrkMtx.Rotation) * WrkMtx.TextHeight, -Math.Cos(WrkMtx.Rotation) * WrkMtx.TextHeight, 0)
            Dim TxtLin() As String = WrkMtx.Text.Replace(vbCr, "").Split(CChar(vbLf))
            For LinCnt As Integer = 0 To TxtLin.Length - 1
                AddGlyphs(TxtLin(LinCnt), WrkMtx.Location + LinVec * (1 + LinCnt * 5 / 3), WrkMtx.TextHeight, WrkMtx.Rotation, PlyLst)
            Next
        ElseIf TypeOf WrkEnt Is Line Then
            PlyLst.Add(New List(Of Point3d)({CType(WrkEnt, Line).StartPoint, CType(WrkEnt, Line).EndPoint}))
        ElseIf TypeOf WrkEnt Is Polyline Then
            ' Straight segments keep their two ends, arc segments get 16 steps.
            Dim WrkPly As Polyline = WrkEnt
            Dim PlyPnt As New List(Of Point3d)({WrkPly.GetPoint3dAt(0)})
            For SegCnt As Integer = 0 To CInt(WrkPly.EndParam) - 1
                Dim StpCnt As Integer = If(WrkPly.GetBulgeAt(SegCnt) = 0, 1, 16)
                For StpNum As Integer = 1 To StpCnt
                    PlyPnt.Add(WrkPly.GetPointAtParameter(SegCnt + StpNum / StpCnt))
                Next
            Next
            PlyLst.Add(PlyPnt)
        ElseIf TypeOf WrkEnt Is Curve Then
            Dim WrkCrv As Curve = WrkEnt
            PlyLst.Add(Enumerable.Range(0, 65).Select(Function(StpNum) WrkCrv.GetPointAtParameter(WrkCrv.StartParam + (WrkCrv.EndParam - WrkCrv.StartParam) * StpNum / 64)).ToList)
        Else
            Dim ExpObj As New DBObjectCollection
            Try
                WrkEnt.Explode(ExpObj)
            Catch ex As System.Exception
                Exit Sub
            End Try
            For Each ExpEnt As Entity In ExpObj
                AddOutlines(ExpEnt, PlyLst)
                ExpEnt.Dispose()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Traces a line of text as glyph outlines in the sans-serif font, from its left baseline
    ''' point, with capitals about as tall as the text height.
    ''' </summary>
    Private Sub AddGlyphs(ByVal TxtStr As String, ByVal BasPnt As Point3d, ByVal TxtHgt As Double, ByVal TxtRot As Double, ByVal PlyLst As List(Of List(Of Point3d)))
        If String.IsNullOrEmpty(TxtStr) Then Exit Sub
        Dim FntFam As FontFamily = FontFamily.GenericSansSerif
        Using TxtPth As New GraphicsPath
            Dim EmSiz As Single = CSng(TxtHgt / 0.72)
            TxtPth.AddString(TxtStr, FntFam, 0, EmSiz, New PointF(0, 0), StringFormat.GenericTypographic)
            TxtPth.Flatten()
            If TxtPth.PointCount = 0 Then Exit Sub
            Dim BasLin As Double = EmSiz * FntFam.GetCellAscent(FontStyle.Regular) / FntFam.GetEmHeight(FontStyle.Regular)
            Dim RotMat As Matrix3d = Matrix3d.Rotation(TxtRot, Vector3d.ZAxis, Point3d.Origin)
            Dim PthPnt() As PointF = TxtPth.PathPoints, PthTyp() As Byte = TxtPth.PathTypes
            Dim FigPnt As List(Of Point3d) = Nothing
            For PntCnt As Integer = 0 To PthPnt.Length - 1
                If (PthTyp(PntCnt) And 7) = 0 Then FigPnt = New List(Of Point3d) : PlyLst.Add(FigPnt)
                FigPnt.Add(New Point3d(PthPnt(PntCnt).X, BasLin - PthPnt(PntCnt).Y, 0).TransformBy(RotMat) + Point3d.Origin.GetVectorTo(BasPnt))
                ' A closed figure repeats its first point.
                If (PthTyp(PntCnt) And &H80) <> 0 Then FigPnt.Add(FigPnt(0))
            Next
        End Using
    End Sub

    Private Sub WriteRecord(ByVal BinWrt As BinaryWriter, ByVal RecFun As UShort, ByVal RecPrm() As Short)
        BinWrt.Write(CUInt(3 + RecPrm.Length))
        BinWrt.Write(RecFun)
        For Each PrmWrd As Short In RecPrm : BinWrt.Write(PrmWrd) : Next
    End Sub

End Module
