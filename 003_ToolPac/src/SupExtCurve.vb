Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>Sampling, measuring and offsetting curves.</summary>
Public Module SupExtCurve

    ''' <summary>A copy of the curve projected onto the XY plane at Z 0, not in the database.</summary>
    Public Function Flattened(ByVal CrvObj As Curve) As Curve
        Return CrvObj.GetProjectedCurve(New Plane(Point3d.Origin, Vector3d.ZAxis), Vector3d.ZAxis)
    End Function

    ''' <summary>The length of the curve in plan.</summary>
    Public Function Length2D(ByVal CrvObj As Curve) As Double
        Using FltCrv As Curve = Flattened(CrvObj)
            Return FltCrv.GetDistanceAtParameter(FltCrv.EndParam)
        End Using
    End Function

    ''' <summary>
    ''' Command: offsets the selected curves to the Left, the Right or Both sides by a horizontal
    ''' distance, raised by a vertical one. The answers are remembered.
    ''' </summary>
    Public Sub Offsets()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim RegKey As String = "PthDrwOfs"
        Dim HorOpt As New PromptDoubleOptions(vbCrLf & "DS> Horizontal Distance:")
        HorOpt.DefaultValue = CDbl(GenRegistry.RegGetValue("ToolPac", RegKey, "HorDis", 10.0))
        Dim HorRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(HorOpt)
        If HorRes.Status <> PromptStatus.OK Then Exit Sub
        Dim VerOpt As New PromptDoubleOptions(vbCrLf & "DS> Vertical Distance:")
        VerOpt.DefaultValue = CDbl(GenRegistry.RegGetValue("ToolPac", RegKey, "VerDis", 0.0))
        Dim VerRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(VerOpt)
        If VerRes.Status <> PromptStatus.OK Then Exit Sub
        Dim SidOpt As New PromptKeywordOptions(vbCrLf & "DS> Side:")
        SidOpt.Keywords.Add("Left") : SidOpt.Keywords.Add("Right") : SidOpt.Keywords.Add("Both")
        SidOpt.Keywords.Default = CStr(GenRegistry.RegGetValue("ToolPac", RegKey, "OfsSid", "Both"))
        Dim SidRes As PromptResult = SupExtEditor.ActEdt.GetKeywords(SidOpt)
        If SidRes.Status <> PromptStatus.OK Then Exit Sub
        Dim SelFlt As New SelectionFilter({New TypedValue(CInt(DxfCode.Start), "ARC,CIRCLE,LINE,LWPOLYLINE,POLYLINE,SPLINE")})
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", RegKey, "HorDis", HorRes.Value)
        GenRegistry.RegPutValue("ToolPac", RegKey, "VerDis", VerRes.Value)
        GenRegistry.RegPutValue("ToolPac", RegKey, "OfsSid", SidRes.StringResult)
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each CrvOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CrvObj As Curve = DirectCast(CrvOid.GetObject(OpenMode.ForRead), Curve)
                If SidRes.StringResult <> "Right" Then Offsets(CrvObj, "N", HorRes.Value, VerRes.Value)
                If SidRes.StringResult <> "Left" Then Offsets(CrvObj, "R", HorRes.Value, VerRes.Value)
            Next
            WrkTrn.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Adds a copy of the curve to its space, HorDis away in plan to the left of its direction
    ''' ("N") or to the right ("R") and VerDis higher. Corners are mitred and arcs keep their bulge;
    ''' a spline moves its fit or control points. Returns the new id (none for other curves).
    ''' </summary>
    Public Function Offsets(ByVal CrvObj As Curve, ByVal SidKey As String, ByVal HorDis As Double, ByVal VerDis As Double) As List(Of ObjectId)
        Dim NewIds As New List(Of ObjectId)
        Dim OfsDis As Double = If(SidKey = "R", -HorDis, HorDis)
        Dim VtxLst As List(Of Vertex3d) = If(TypeOf CrvObj Is Arc, New List(Of Vertex3d), GenFigures.GetData(CrvObj))
        If VtxLst.Count = 0 AndAlso Not (TypeOf CrvObj Is Arc OrElse TypeOf CrvObj Is Circle) Then Return NewIds
        Dim NewCrv As Curve = DirectCast(CrvObj.Clone(), Curve)
        Dim OwnBtr As BlockTableRecord = DirectCast(CrvObj.OwnerId.GetObject(OpenMode.ForWrite), BlockTableRecord)
        NewIds.Add(OwnBtr.AppendEntity(NewCrv))
        CrvObj.Database.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(NewCrv, True)
        If VtxLst.Count = 0 Then
            ' Arcs and circles run counterclockwise about +Z, so their left side is the inside.
            Dim RndObj As Object = NewCrv
            RndObj.Radius = RndObj.Radius - OfsDis * If(RndObj.Normal.Z < 0, -1.0, 1.0)
            RndObj.Center = New Point3d(RndObj.Center.X, RndObj.Center.Y, RndObj.Center.Z + VerDis)
            Return NewIds
        End If
        Dim VtxCnt As Integer = VtxLst.Count, IsCls As Boolean = CrvObj.Closed
        Dim NewLst As New List(Of Vertex3d)
        For VtxIdx As Integer = 0 To VtxCnt - 1
            Dim VtxPnt As Point3d = VtxLst(VtxIdx).Point
            Dim HasPrv As Boolean = VtxIdx > 0 OrElse IsCls, HasNxt As Boolean = VtxIdx < VtxCnt - 1 OrElse IsCls
            Dim PrvVtx As Vertex3d = VtxLst((VtxIdx + VtxCnt - 1) Mod VtxCnt), NxtVtx As Vertex3d = VtxLst((VtxIdx + 1) Mod VtxCnt)
            ' Left normals of the segments arriving at and leaving the vertex, at their ends.
            Dim NrmOut As Vector3d = LeftNormal(VtxPnt, NxtVtx.Point, VtxLst(VtxIdx).Bulge, False)
            Dim NrmInn As Vector3d = If(HasPrv, LeftNormal(PrvVtx.Point, VtxPnt, PrvVtx.Bulge, True), NrmOut)
            If Not HasNxt Then NrmOut = NrmInn
            Dim MtrFac As Double = 1 + NrmInn.DotProduct(NrmOut)
            Dim OfsVec As Vector3d = If(MtrFac < 0.000001, NrmOut * OfsDis, (NrmInn + NrmOut) * (OfsDis / MtrFac))
            NewLst.Add(New Vertex3d(New Point3d(VtxPnt.X + OfsVec.X, VtxPnt.Y + OfsVec.Y, VtxPnt.Z + VerDis), VtxLst(VtxIdx).Bulge))
        Next
        GenFigures.SetData(NewCrv, NewLst)
        Return NewIds
    End Function

    ' The plan unit normal to the left of a segment with the given bulge, at its start or end.
    Private Function LeftNormal(ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal BlgVal As Double, ByVal AtEnd As Boolean) As Vector3d
        Dim TanAng As Double = Math.Atan2(Pnt2.Y - Pnt1.Y, Pnt2.X - Pnt1.X) + If(AtEnd, 2, -2) * Math.Atan(BlgVal)
        Return New Vector3d(-Math.Sin(TanAng), Math.Cos(TanAng), 0)
    End Function

    ''' <summary>
    ''' The point at a fraction (0 to 1) of the curve's length, or of its parameter range when
    ''' ByLen is False. A fraction outside 0 to 1 gives an invalid (NaN) point.
    ''' </summary>
    Public Function PointAtPerc(ByVal CrvObj As Curve, ByVal PrcVal As Double, ByVal ByLen As Boolean) As Point3d
        If PrcVal < 0 OrElse PrcVal > 1 Then Return New Point3d(Double.NaN, Double.NaN, Double.NaN)
        If ByLen Then Return CrvObj.GetPointAtDist(PrcVal * CrvObj.GetDistanceAtParameter(CrvObj.EndParam))
        Return CrvObj.GetPointAtParameter(CrvObj.StartParam + PrcVal * (CrvObj.EndParam - CrvObj.StartParam))
    End Function

    ''' <summary>
    ''' Points along the curve as PntPrm asks (no parameters: the vertices). Vertices are those of
    ''' a line or polyline, the control points of a spline, the ends of an arc; a closed curve does
    ''' not repeat its first point. Curves without vertices are sampled as with a negative interval.
    ''' </summary>
    <Extension()> Public Function Points(ByVal CrvObj As Curve, Optional ByVal PntPrm As PointParms = Nothing) As List(Of Point3d)
        Dim UseInt As Double = If(PntPrm Is Nothing, 0.0, PntPrm.Interval)
        Dim PntLst As New List(Of Point3d)
        If UseInt > 0 Then
            Dim CrvLen As Double = CrvObj.GetDistanceAtParameter(CrvObj.EndParam)
            Dim StpCnt As Integer = CInt(Math.Floor(CrvLen / UseInt + 0.000000001))
            For StpIdx As Integer = 0 To StpCnt : PntLst.Add(CrvObj.GetPointAtDist(Math.Min(StpIdx * UseInt, CrvLen))) : Next
            If StpCnt * UseInt < CrvLen - 0.000000001 Then PntLst.Add(CrvObj.EndPoint)
        ElseIf TypeOf CrvObj Is Spline AndAlso UseInt = 0 Then
            Dim SplObj As Spline = DirectCast(CrvObj, Spline)
            For PntIdx As Integer = 0 To SplObj.NumControlPoints - 1 : PntLst.Add(SplObj.GetControlPointAt(PntIdx)) : Next
        ElseIf TypeOf CrvObj Is Arc Then
            Dim ArcObj As Arc = DirectCast(CrvObj, Arc)
            PntLst.Add(ArcObj.StartPoint)
            If UseInt < 0 Then PntLst.AddRange(ExtCircularArc.Points(New CircularArc3d(ArcObj.StartPoint, ArcObj.MidPoint, ArcObj.EndPoint), 0))
            PntLst.Add(ArcObj.EndPoint)
        ElseIf TypeOf CrvObj Is Circle Then
            Dim CirObj As Circle = DirectCast(CrvObj, Circle)
            PntLst.AddRange(ExtCircularArc.Points(New CircularArc3d(CirObj.Center, CirObj.Normal, CirObj.Radius), 0))
        Else
            Dim VtxLst As List(Of Vertex3d) = If(TypeOf CrvObj Is Spline, New List(Of Vertex3d), GenFigures.GetData(CrvObj))
            If VtxLst.Count = 0 Then
                ' No vertices (an ellipse, a spline followed closely): 100 even steps along it.
                Dim CrvLen As Double = CrvObj.GetDistanceAtParameter(CrvObj.EndParam)
                For StpIdx As Integer = 0 To 100 : PntLst.Add(CrvObj.GetPointAtDist(CrvLen * StpIdx / 100)) : Next
            End If
            For VtxIdx As Integer = 0 To VtxLst.Count - 1
                PntLst.Add(VtxLst(VtxIdx).Point)
                Dim BlgVal As Double = VtxLst(VtxIdx).Bulge
                If UseInt < 0 AndAlso BlgVal <> 0 AndAlso (VtxIdx < VtxLst.Count - 1 OrElse CrvObj.Closed) Then
                    ' The middle of a bulged segment lies bulge x half-chord to the right of the chord's middle.
                    Dim Pnt1 As Point3d = VtxLst(VtxIdx).Point, Pnt2 As Point3d = VtxLst((VtxIdx + 1) Mod VtxLst.Count).Point
                    Dim SagFac As Double = BlgVal / 2
                    Dim MidPnt As New Point3d((Pnt1.X + Pnt2.X) / 2 + SagFac * (Pnt2.Y - Pnt1.Y), (Pnt1.Y + Pnt2.Y) / 2 - SagFac * (Pnt2.X - Pnt1.X), (Pnt1.Z + Pnt2.Z) / 2)
                    PntLst.AddRange(ExtCircularArc.Points(New CircularArc3d(Pnt1, MidPnt, Pnt2), 0))
                End If
            Next
        End If
        If CrvObj.Closed AndAlso PntLst.Count > 1 AndAlso PntLst.Last.DistanceTo(PntLst.First) <= 0.000000001 Then PntLst.RemoveAt(PntLst.Count - 1)
        Return PntLst
    End Function

    ''' <summary>The index of the curve's segment nearest Pnt: the whole part of its parameter there.</summary>
    Public Function Segment(ByVal CrvObj As Curve, ByVal Pnt As Point3d) As Double
        Dim ParVal As Double = CrvObj.GetParameterAtPoint(CrvObj.GetClosestPointTo(Pnt, False))
        Return Math.Max(0, Math.Min(Math.Floor(ParVal), Math.Ceiling(CrvObj.EndParam) - 1))
    End Function

End Module
