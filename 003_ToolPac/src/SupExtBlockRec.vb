Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Makes entities in a block record (model space, a layout or a block). Each new entity takes the
''' database defaults (current layer, colour, linetype) and joins the caller's transaction.
''' </summary>
Public Module SupExtBlockRec

    ' Appends the new entity to the record and to the running transaction.
    Private Function Append(Of T As Entity)(ByVal BlkRec As BlockTableRecord, ByVal NewEnt As T) As T
        NewEnt.SetDatabaseDefaults(BlkRec.Database)
        BlkRec.AppendEntity(NewEnt)
        Dim TopTrx As Transaction = BlkRec.Database.TransactionManager.TopTransaction
        If TopTrx IsNot Nothing Then TopTrx.AddNewlyCreatedDBObject(NewEnt, True)
        Return NewEnt
    End Function

    <Extension()> Public Function Add3DPolyline(ByVal BlkRec As BlockTableRecord, ByVal PntLst As List(Of Point3d)) As Polyline3d
        Return Append(BlkRec, New Polyline3d(Poly3dType.SimplePoly, New Point3dCollection(PntLst.ToArray), False))
    End Function

    <Extension()> Public Function AddCircle(ByVal BlkRec As BlockTableRecord, ByVal CenPnt As Point3d, ByVal CirRad As Double) As ObjectId
        Return Append(BlkRec, New Circle(CenPnt, Vector3d.ZAxis, CirRad)).ObjectId
    End Function

    ''' <summary>An aligned dimension from Pnt1 to Pnt2 with its dimension line on them; "&lt;&gt;" in the text stands for the measurement.</summary>
    <Extension()> Public Function AddDimAli(ByVal BlkRec As BlockTableRecord, ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal DimTxt As String) As AlignedDimension
        Dim NewDim As New AlignedDimension(Pnt1, Pnt2, Pnt2, DimTxt, ObjectId.Null)
        NewDim.TextPosition = Pnt1 + Pnt1.GetVectorTo(Pnt2) * 0.5
        Return Append(BlkRec, NewDim)
    End Function

    ''' <summary>An ordinate dimension at CrdPnt whose leader ends at the label point with the given text.</summary>
    <Extension()> Public Sub AddDimOrd(ByVal BlkRec As BlockTableRecord, ByVal CrdPnt As Point3d, ByVal LblPnt As Point3d, ByVal DimTxt As String)
        ' A leader running more up or down than across measures along X, as the host does.
        Dim UseXax As Boolean = Math.Abs(LblPnt.Y - CrdPnt.Y) >= Math.Abs(LblPnt.X - CrdPnt.X)
        Dim NewDim As New OrdinateDimension(UseXax, CrdPnt, LblPnt, DimTxt, ObjectId.Null)
        NewDim.TextPosition = LblPnt
        Append(BlkRec, NewDim)
    End Sub

    ''' <summary>A full ellipse; the major axis vector gives direction and radius, the ratio the minor radius.</summary>
    <Extension()> Public Function AddEllipse(ByVal BlkRec As BlockTableRecord, ByVal CenPnt As Point3d, ByVal MajAxs As Vector3d, ByVal AxsRat As Double) As Ellipse
        Return Append(BlkRec, New Ellipse(CenPnt, Vector3d.ZAxis, MajAxs, AxsRat, 0, 2 * Math.PI))
    End Function

    <Extension()> Public Function AddFace(ByVal BlkRec As BlockTableRecord, ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal Pnt3 As Point3d, ByVal Pnt4 As Point3d) As Face
        Return Append(BlkRec, New Face(Pnt1, Pnt2, Pnt3, Pnt4, True, True, True, True))
    End Function

    ''' <summary>A predefined-pattern hatch bounded by the entity BndOid.</summary>
    <Extension()> Public Function AddHatch(ByVal BlkRec As BlockTableRecord, ByVal BndOid As ObjectId, ByVal PatNam As String, ByVal PatScl As Double, ByVal IsAsso As Boolean) As ObjectId
        Dim NewHch As Hatch = Append(BlkRec, New Hatch())
        NewHch.PatternScale = PatScl
        NewHch.SetHatchPattern(HatchPatternType.PreDefined, PatNam)
        NewHch.Associative = IsAsso
        NewHch.AppendLoop(HatchLoopTypes.Outermost, New ObjectIdCollection(New ObjectId() {BndOid}))
        Return NewHch.ObjectId
    End Function

    ''' <summary>An image of the definition at InsPnt, ImgWid wide; without a height the image keeps its aspect.</summary>
    <Extension()> Public Sub AddImage(ByVal BlkRec As BlockTableRecord, ByVal ImgDef As RasterImageDef, ByVal InsPnt As Point3d, ByVal ImgWid As Double, Optional ByVal ImgHgt As Double = 0)
        If ImgHgt <= 0 Then ImgHgt = ImgWid * ImgDef.Size.Y / ImgDef.Size.X
        Dim ImgRef As New RasterImage With {.ImageDefId = ImgDef.ObjectId}
        ImgRef.Orientation = New CoordinateSystem3d(InsPnt, New Vector3d(ImgWid, 0, 0), New Vector3d(0, ImgHgt, 0))
        Append(BlkRec, ImgRef).AssociateRasterDef(ImgDef)
    End Sub

    ''' <summary>An insert of BlkRec scaled evenly; each attribute takes its value from AttDic by tag, else its default.</summary>
    <Extension()> Public Function AddInsert(ByVal SpcRec As BlockTableRecord, ByVal BlkRec As BlockTableRecord, ByVal InsPnt As Point3d, ByVal InsScl As Double, ByVal InsRot As Double, ByVal AttDic As Dictionary(Of String, String)) As BlockReference
        Dim BlkRef As BlockReference = Append(SpcRec, New BlockReference(InsPnt, BlkRec.ObjectId) With {.ScaleFactors = New Scale3d(InsScl, InsScl, InsScl), .Rotation = InsRot})
        Dim TopTrx As Transaction = SpcRec.Database.TransactionManager.TopTransaction
        For Each EntOid As ObjectId In BlkRec
            Dim AttDef As AttributeDefinition = TryCast(EntOid.GetObject(OpenMode.ForRead), AttributeDefinition)
            If AttDef Is Nothing Then Continue For
            Dim AttRef As New AttributeReference
            AttRef.SetAttributeFromBlock(AttDef, BlkRef.BlockTransform)
            Dim AttVal As String = Nothing
            If AttDic IsNot Nothing AndAlso AttDic.TryGetValue(AttDef.Tag, AttVal) Then AttRef.TextString = AttVal
            BlkRef.AttributeCollection.AppendAttribute(AttRef)
            If TopTrx IsNot Nothing Then TopTrx.AddNewlyCreatedDBObject(AttRef, True)
        Next
        Return BlkRef
    End Function

    <Extension()> Public Function AddLine(ByVal BlkRec As BlockTableRecord, ByVal BegPnt As Point3d, ByVal EndPnt As Point3d) As ObjectId
        Return Append(BlkRec, New Line(BegPnt, EndPnt)).ObjectId
    End Function

    <Extension()> Public Function AddLine(ByVal BlkRec As BlockTableRecord, ByVal BegX As Double, ByVal BegY As Double, ByVal EndX As Double, ByVal EndY As Double) As ObjectId
        Return AddLine(BlkRec, New Point3d(BegX, BegY, 0), New Point3d(EndX, EndY, 0))
    End Function

    ''' <summary>A lightweight polyline through the points at the first point's elevation; bulges per vertex, or none.</summary>
    <Extension()> Public Function AddLWPolyline(ByVal BlkRec As BlockTableRecord, ByVal PntLst As List(Of Point3d), ByVal BlgLst As List(Of Double)) As Polyline
        Dim NewPly As New Polyline(PntLst.Count)
        For PntIdx As Integer = 0 To PntLst.Count - 1
            Dim PntBlg As Double = If(BlgLst IsNot Nothing AndAlso PntIdx < BlgLst.Count, BlgLst(PntIdx), 0)
            NewPly.AddVertexAt(PntIdx, New Point2d(PntLst(PntIdx).X, PntLst(PntIdx).Y), PntBlg, 0, 0)
        Next
        If PntLst.Count > 0 Then NewPly.Elevation = PntLst(0).Z
        Return Append(BlkRec, NewPly)
    End Function

    ''' <summary>A multileader from the arrow at BegPnt to the text (at TEXTSIZE) at TxtPnt.</summary>
    <Extension()> Public Function AddMleader(ByVal BlkRec As BlockTableRecord, ByVal BegPnt As Point3d, ByVal TxtPnt As Point3d, ByVal TxtStr As String) As ObjectId
        Dim NewMld As New MLeader
        Dim NewMtx As New MText With {.Contents = TxtStr, .Location = TxtPnt, .TextHeight = CDbl(Application.GetSystemVariable("TEXTSIZE"))}
        NewMld.ContentType = ContentType.MTextContent
        NewMld.MText = NewMtx
        NewMld.AddLeaderLine(BegPnt)
        Return Append(BlkRec, NewMld).ObjectId
    End Function

    <Extension()> Public Function AddMline(ByVal BlkRec As BlockTableRecord, ByVal PntLst As List(Of Point3d)) As Mline
        Dim NewMln As New Mline
        For Each WrkPnt As Point3d In PntLst : NewMln.AppendSegment(WrkPnt) : Next
        Return Append(BlkRec, NewMln)
    End Function

    ''' <summary>Multiline text at TEXTSIZE; the rotation is in radians.</summary>
    <Extension()> Public Function AddMtext(ByVal BlkRec As BlockTableRecord, ByVal InsPnt As Point3d, ByVal TxtRot As Double, ByVal TxtAtt As AttachmentPoint, ByVal TxtStr As String) As ObjectId
        Dim NewMtx As New MText With {.Contents = TxtStr, .Location = InsPnt, .Attachment = TxtAtt, .TextHeight = CDbl(Application.GetSystemVariable("TEXTSIZE"))}
        NewMtx.Rotation = TxtRot
        Return Append(BlkRec, NewMtx).ObjectId
    End Function

    <Extension()> Public Function AddPoint(ByVal BlkRec As BlockTableRecord, ByVal PntPos As Point3d) As ObjectId
        Return Append(BlkRec, New DBPoint(PntPos)).ObjectId
    End Function

    ''' <summary>The region made from the closed curve (or the curves that close end to end).</summary>
    <Extension()> Public Function AddRegion(ByVal BlkRec As BlockTableRecord, ByVal OidLst As List(Of ObjectId)) As Region
        Dim CrvCol As New DBObjectCollection
        For Each CrvOid As ObjectId In OidLst : CrvCol.Add(CrvOid.GetObject(OpenMode.ForRead)) : Next
        Return Append(BlkRec, CType(Region.CreateFromCurves(CrvCol)(0), Region))
    End Function

    ''' <summary>A 2d solid over three or four points given in order around the shape.</summary>
    <Extension()> Public Function AddSolid(ByVal BlkRec As BlockTableRecord, ByVal PntLst As List(Of Point3d)) As Solid
        ' The solid's corners run 1-2-4-3 around its outline.
        Dim LstPnt As Point3d = PntLst(Math.Min(3, PntLst.Count - 1))
        Return Append(BlkRec, New Solid(PntLst(0), PntLst(1), LstPnt, PntLst(2)))
    End Function

    ''' <summary>A cubic spline fitted through the points.</summary>
    <Extension()> Public Function AddSpline(ByVal BlkRec As BlockTableRecord, ByVal PntLst As List(Of Point3d)) As Spline
        Return Append(BlkRec, New Spline(New Point3dCollection(PntLst.ToArray), 4, 0.0))
    End Function

    ''' <summary>Puts the entities on top of the record's draw order.</summary>
    <Extension()> Public Sub MoveToTop(ByVal BlkRec As BlockTableRecord, ByVal OidLst As IEnumerable(Of ObjectId))
        Dim DrwOrd As DrawOrderTable = CType(BlkRec.DrawOrderTableId.GetObject(OpenMode.ForWrite), DrawOrderTable)
        DrwOrd.MoveToTop(New ObjectIdCollection(OidLst.ToArray))
    End Sub

    ''' <summary>The tags of the block's attribute definitions, in order.</summary>
    <Extension()> Public Function TagList(ByVal BlkRec As BlockTableRecord) As List(Of String)
        Dim TagLst As New List(Of String)
        For Each EntOid As ObjectId In BlkRec
            Dim AttDef As AttributeDefinition = TryCast(EntOid.GetObject(OpenMode.ForRead), AttributeDefinition)
            If AttDef IsNot Nothing Then TagLst.Add(AttDef.Tag)
        Next
        Return TagLst
    End Function

End Module
