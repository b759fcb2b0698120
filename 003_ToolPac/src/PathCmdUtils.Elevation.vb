Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Path elevation commands: vertex elevations set, raised, interpolated, graded and draped on a
''' surface; two paths compared and a path's statistics listed. A path is a polyline of any kind.
''' </summary>
Partial Public Module PathCmdUtils

    ''' <summary>
    ''' DXF names for the selection filter; the comma list matches lightweight polylines and
    ''' POLYLINE entities, which cover both 2D and 3D polylines.
    ''' </summary>
    Private Const PthTyp As String = "LWPOLYLINE,POLYLINE"

    ''' <summary>The paths the user selects (Nothing when none or cancelled).</summary>
    Private Function PathSet() As ObjectId()
        ' The filter restricts the selection to paths, so the callers can treat every returned id
        ' as a polyline.
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(CInt(DxfCode.Start), PthTyp)}))
        Return If(SelRes.Status = PromptStatus.OK, SelRes.Value.GetObjectIds, Nothing)
    End Function

    ''' <summary>The path the user picks (ObjectId.Null when cancelled); with Only3d a 3D polyline alone.</summary>
    Private Function PathPick(ByVal PmtMsg As String, Optional ByVal Only3d As Boolean = False) As ObjectId
        Dim EntOpt As New PromptEntityOptions(vbCrLf & "DS> " & PmtMsg)
        EntOpt.SetRejectMessage(vbCrLf & "DS> Select a " & If(Only3d, "3D ", "") & "Polyline !")
        ' With Only3d the lightweight and 2D polyline classes are never allowed, so only a
        ' Polyline3d is accepted; the True flag asks for an exact class match.
        If Not Only3d Then EntOpt.AddAllowedClass(GetType(Polyline), True) : EntOpt.AddAllowedClass(GetType(Polyline2d), True)
        EntOpt.AddAllowedClass(GetType(Polyline3d), True)
        Dim EntRes As PromptEntityResult = ActEdt.GetEntity(EntOpt)
        Return If(EntRes.Status = PromptStatus.OK, EntRes.ObjectId, ObjectId.Null)
    End Function

    ''' <summary>
    ''' Command: sets every vertex of the selected paths to one elevation (Set), raises them all
    ''' (Add), or puts the inner vertices on the straight grade between the end vertices by plan
    ''' distance (Interpolate). A lightweight polyline keeps one elevation, its first vertex's.
    ''' </summary>
    Public Sub Elevations()
        SetCommandHelp(ActEdt, "")
        ' Each method's value is stored under its own name in this section, so Set and Add keep
        ' separate defaults.
        Const RegKey As String = "PthElvOpt"
        Dim KeyOpt As New PromptKeywordOptions(vbCrLf & "DS> Elevations:")
        KeyOpt.Keywords.Add("Set") : KeyOpt.Keywords.Add("Add") : KeyOpt.Keywords.Add("Interpolate")
        KeyOpt.Keywords.Default = CStr(RegGetValue("ToolPac", RegKey, "ElvMth", "Set"))
        Dim KeyRes As PromptResult = ActEdt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK Then Exit Sub
        Dim ElvMth As String = KeyRes.StringResult, ElvVal As Double = 0
        If ElvMth <> "Interpolate" Then
            Dim DblOpt As New PromptDoubleOptions(vbCrLf & "DS> " & If(ElvMth = "Set", "Elevation:", "Elevation Change:"))
            DblOpt.DefaultValue = CDbl(RegGetValue("ToolPac", RegKey, ElvMth, 0.0))
            Dim DblRes As PromptDoubleResult = ActEdt.GetDouble(DblOpt)
            If DblRes.Status <> PromptStatus.OK Then Exit Sub
            ElvVal = DblRes.Value
        End If
        Dim PthIds As ObjectId() = PathSet()
        If PthIds Is Nothing Then Exit Sub
        ' Settings are saved only after paths are selected, so cancelling at any prompt leaves the
        ' previous defaults.
        RegPutValue("ToolPac", RegKey, "ElvMth", ElvMth)
        If ElvMth <> "Interpolate" Then RegPutValue("ToolPac", RegKey, ElvMth, ElvVal)
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each PthOid As ObjectId In PthIds
                Dim PthEnt As Entity = DirectCast(WrkTrn.GetObject(PthOid, OpenMode.ForWrite), Entity)
                Dim VtxLst As List(Of Vertex3d) = GetData(PthEnt)
                ' RunDst(i) is the plan distance along the path from the first vertex to vertex i;
                ' for example, plan legs of 3 and 4 give {0, 3, 7}.
                Dim RunDst As New List(Of Double) From {0.0}
                For VtxIdx As Integer = 1 To VtxLst.Count - 1
                    RunDst.Add(RunDst.Last + ExtMath.Distance(VtxLst(VtxIdx - 1).Point, VtxLst(VtxIdx).Point, False))
                Next
                ' The end elevations are captured before the loop rewrites the vertices; for
                ' Interpolate, with a start of 10, an end of 24 and RunDst {0, 3, 7}, the middle
                ' vertex gets 10 + 14 × 3 / 7 = 16.
                Dim BegElv As Double = VtxLst.First.Point.Z, EndElv As Double = VtxLst.Last.Point.Z
                For VtxIdx As Integer = 0 To VtxLst.Count - 1
                    Dim VtxPnt As Point3d = VtxLst(VtxIdx).Point, NewElv As Double
                    Select Case ElvMth
                        Case "Set" : NewElv = ElvVal
                        Case "Add" : NewElv = VtxPnt.Z + ElvVal
                        ' When the total plan length is zero (all vertices stacked in plan), every
                        ' vertex takes the start elevation instead of dividing by zero.
                        Case Else : NewElv = If(RunDst.Last = 0, BegElv, BegElv + (EndElv - BegElv) * RunDst(VtxIdx) / RunDst.Last)
                    End Select
                    VtxLst(VtxIdx).Point = New Point3d(VtxPnt.X, VtxPnt.Y, NewElv)
                Next
                SetData(PthEnt, VtxLst)
            Next
            WrkTrn.Commit()
        End Using
        ' The count reported is the number of paths selected.
        EchoString(ActEdt, "DS> " & PthIds.Length & " Path(s) Revised.")
    End Sub

    ''' <summary>
    ''' Command: grades a 3D path from its first vertex: that vertex takes the starting elevation and
    ''' each next one rises from the one before by the percent grade over their plan distance.
    ''' </summary>
    Public Sub Grade()
        SetCommandHelp(ActEdt, "")
        Dim PthOid As ObjectId = PathPick("Select 3D Path:", True)
        If PthOid.IsNull Then Exit Sub
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim PthEnt As Entity = DirectCast(WrkTrn.GetObject(PthOid, OpenMode.ForWrite), Entity)
            Dim VtxLst As List(Of Vertex3d) = GetData(PthEnt)
            Dim ElvOpt As New PromptDoubleOptions(vbCrLf & "DS> Starting Elevation:")
            ' The first vertex's current elevation is offered as the starting value.
            ElvOpt.DefaultValue = VtxLst(0).Point.Z
            Dim ElvRes As PromptDoubleResult = ActEdt.GetDouble(ElvOpt)
            ' Exiting inside the Using without Commit discards the transaction, so the path stays
            ' unchanged.
            If ElvRes.Status <> PromptStatus.OK Then Exit Sub
            Dim GrdOpt As New PromptDoubleOptions(vbCrLf & "DS> Percent Grade:")
            GrdOpt.DefaultValue = CDbl(RegGetValue("ToolPac", "PthGrdElv", "GrdVal", 0.0))
            Dim GrdRes As PromptDoubleResult = ActEdt.GetDouble(GrdOpt)
            If GrdRes.Status <> PromptStatus.OK Then Exit Sub
            RegPutValue("ToolPac", "PthGrdElv", "GrdVal", GrdRes.Value)
            VtxLst(0).Point = New Point3d(VtxLst(0).Point.X, VtxLst(0).Point.Y, ElvRes.Value)
            ' Each vertex is graded from the one before it after that one has been set, so the
            ' rises chain forward from the starting elevation.
            For VtxIdx As Integer = 1 To VtxLst.Count - 1
                SetElevByGrade(VtxLst(VtxIdx).Point, VtxLst(VtxIdx - 1).Point, GrdRes.Value, GradeMethod.Percent)
            Next
            SetData(PthEnt, VtxLst)
            WrkTrn.Commit()
            EchoString(ActEdt, "DS> End Elevation: " & VtxLst.Last.Point.Z.ToString("0.000"))
        End Using
    End Sub

    ''' <summary>
    ''' Command: drapes the selected paths on a surface. Each gives a new 3D polyline on its layer
    ''' through its vertices and the points where it crosses the surface's triangle edges in plan,
    ''' at the surface's elevation; points off the surface are left out. Arcs are taken as chords.
    ''' </summary>
    Public Sub Project()
        SetCommandHelp(ActEdt, "")
        Dim SrfOpt As New PromptEntityOptions(vbCrLf & "DS> Select Surface:")
        SrfOpt.SetRejectMessage(vbCrLf & "DS> Selection Error !")
        SrfOpt.AddAllowedClass(GetType(Surface), True)
        Dim SrfRes As PromptEntityResult = ActEdt.GetEntity(SrfOpt)
        If SrfRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PthIds As ObjectId() = PathSet()
        If PthIds Is Nothing Then Exit Sub
        Dim NewCnt As Integer = 0
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim SrfObj As Surface = DirectCast(WrkTrn.GetObject(SrfRes.ObjectId, OpenMode.ForRead), Surface)
            Dim TriLst As List(Of Triangle) = SrfObj.Triangles
            ' Every triangle corner elevation is gathered; the vertical probe then runs from one
            ' unit above the highest to one below the lowest, so it spans the whole surface
            ' (corners from 12 to 30 give 31 and 11).
            Dim TriElv As List(Of Double) = TriLst.SelectMany(Function(TriObj) {TriObj.PointA.Z, TriObj.PointB.Z, TriObj.PointC.Z}).ToList
            Dim TopElv As Double = TriElv.Max + 1, BotElv As Double = TriElv.Min - 1
            For Each PthOid As ObjectId In PthIds
                Dim PthEnt As Curve = DirectCast(WrkTrn.GetObject(PthOid, OpenMode.ForRead), Curve)
                Dim VtxPts As List(Of Point3d) = GetData(PthEnt).Points
                ' For a closed path the first vertex is appended again, so the closing segment is
                ' walked like any other.
                If PthEnt.Closed Then VtxPts.Add(VtxPts(0))
                Dim DrpPts As New Point3dCollection
                ' A closed path stops before the appended copy, and its closed flag closes the new
                ' polyline; an open path also visits its last vertex, but only with fraction 0.
                For VtxIdx As Integer = 0 To VtxPts.Count - If(PthEnt.Closed, 2, 1)
                    ' Fraction 0 is the segment's start vertex, so each vertex is probed as well
                    ' as the edge crossings.
                    Dim PrmLst As New List(Of Double) From {0.0}
                    If VtxIdx < VtxPts.Count - 1 Then PrmLst.AddRange(EdgeCrossings(VtxPts(VtxIdx), VtxPts(VtxIdx + 1), TriLst))
                    ' Sorting puts the crossings in order along the segment, so the draped points
                    ' follow the path.
                    For Each PrmVal As Double In PrmLst.OrderBy(Function(Prm) Prm)
                        ' Math.Min makes the last vertex of an open path point to itself, so its
                        ' fraction 0 gives that vertex.
                        Dim PlnPnt As Point3d = VtxPts(VtxIdx) + VtxPts(VtxIdx).GetVectorTo(VtxPts(Math.Min(VtxIdx + 1, VtxPts.Count - 1))) * PrmVal
                        ' An X of NaN is taken to mean the probe missed the surface, and that
                        ' point is dropped.
                        Dim SrfPnt As Point3d = Intersection(SrfObj, New Point3d(PlnPnt.X, PlnPnt.Y, TopElv), New Point3d(PlnPnt.X, PlnPnt.Y, BotElv))
                        If Double.IsNaN(SrfPnt.X) Then Continue For
                        ' Points closer than 1e-9 to the previous one are merged, such as the same
                        ' crossing found on an edge shared by two triangles.
                        If DrpPts.Count = 0 OrElse ExtMath.Distance(DrpPts(DrpPts.Count - 1), SrfPnt, True) > 0.000000001 Then DrpPts.Add(SrfPnt)
                    Next
                Next
                ' A path with fewer than two draped points gives no polyline and is not counted.
                If DrpPts.Count < 2 Then Continue For
                Dim NewPln As New Polyline3d(Poly3dType.SimplePoly, DrpPts, PthEnt.Closed)
                NewPln.SetPropertiesFrom(PthEnt)
                ' The new polyline goes into the same block as its source path, which is left
                ' unchanged.
                DirectCast(WrkTrn.GetObject(PthEnt.OwnerId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(NewPln)
                WrkTrn.AddNewlyCreatedDBObject(NewPln, True)
                NewCnt += 1
            Next
            WrkTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & NewCnt & " Path(s) Projected.")
    End Sub

    ' The fractions (strictly between 0 and 1) of the plan segment Pnt1-Pnt2 where it crosses the triangles' edges.
    Private Function EdgeCrossings(ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal TriLst As List(Of Triangle)) As List(Of Double)
        Dim PrmLst As New List(Of Double)
        ' Only X and Y are used, so crossings are found in plan.
        Dim SegX As Double = Pnt2.X - Pnt1.X, SegY As Double = Pnt2.Y - Pnt1.Y
        For Each TriObj As Triangle In TriLst
            For CorIdx As Integer = 0 To 2
                ' The corners give the edges A-B, B-C and C-A.
                Dim EdgA As Point3d = TriObj(CorIdx), EdgB As Point3d = TriObj((CorIdx + 1) Mod 3)
                Dim EdgX As Double = EdgB.X - EdgA.X, EdgY As Double = EdgB.Y - EdgA.Y
                ' This is the 2D cross product of the segment and edge directions; near zero the
                ' lines are parallel and have no single crossing.
                Dim DenVal As Double = SegX * EdgY - SegY * EdgX
                If Math.Abs(DenVal) < 0.000000000001 Then Continue For
                Dim OfsX As Double = EdgA.X - Pnt1.X, OfsY As Double = EdgA.Y - Pnt1.Y
                ' This solves Pnt1 + t·Seg = EdgA + u·Edg. For the segment (0,0)-(10,0) and the
                ' edge (4,-1)-(4,1): Den = 20, Ofs = (4,-1), t = 8/20 = 0.4 and u = 10/20 = 0.5.
                Dim SegPrm As Double = (OfsX * EdgY - OfsY * EdgX) / DenVal, EdgPrm As Double = (OfsX * SegY - OfsY * SegX) / DenVal
                ' The open bounds on t drop crossings at the segment's own ends, which are probed
                ' as vertices anyway; the closed bounds on u keep crossings through triangle
                ' corners.
                If SegPrm > 0.000000001 AndAlso SegPrm < 0.999999999 AndAlso EdgPrm >= 0 AndAlso EdgPrm <= 1 Then PrmLst.Add(SegPrm)
            Next
        Next
        Return PrmLst
    End Function

    ''' <summary>
    ''' Command: compares a path with a base path. For each of its vertices: the plan offset from the
    ''' base path (positive on its right) and the elevation above the base path there; then the largest.
    ''' </summary>
    Public Sub Difference()
        SetCommandHelp(ActEdt, "")
        Dim BasOid As ObjectId = PathPick("Select Base Path:")
        If BasOid.IsNull Then Exit Sub
        Dim CmpOid As ObjectId = PathPick("Select Path to Compare:")
        If CmpOid.IsNull Then Exit Sub
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim BasCrv As Curve = DirectCast(WrkTrn.GetObject(BasOid, OpenMode.ForRead), Curve)
            Dim VtxPts As List(Of Point3d) = GetData(DirectCast(WrkTrn.GetObject(CmpOid, OpenMode.ForRead), Entity)).Points
            Dim MaxOfs As Double = 0, MaxElv As Double = 0
            ' The flattened copy of the base path is disposed at the end of the Using block.
            Using FltCrv As Curve = SupExtCurve.Flattened(BasCrv)
                For VtxIdx As Integer = 0 To VtxPts.Count - 1
                    Dim VtxPnt As Point3d = VtxPts(VtxIdx)
                    ' The vertex is dropped to Z 0, so the closest point is found in plan against
                    ' the flattened copy.
                    Dim FltPnt As Point3d = FltCrv.GetClosestPointTo(New Point3d(VtxPnt.X, VtxPnt.Y, 0), False)
                    ' The same parameter is used below on the original base path to read its
                    ' elevation there.
                    Dim PrmVal As Double = FltCrv.GetParameterAtPoint(FltPnt)
                    ' The base path's direction there, across a short step each way, tells the side.
                    Dim TanVec As Vector3d = FltCrv.GetPointAtParameter(Math.Max(FltCrv.StartParam, PrmVal - 0.0001)).GetVectorTo(FltCrv.GetPointAtParameter(Math.Min(FltCrv.EndParam, PrmVal + 0.0001)))
                    ' This is the cross product of the base direction and the vector to the
                    ' vertex. With a direction of (1,0) and the vertex 2 units below, it is -2, so
                    ' the next line gives an offset of +2 on the right.
                    Dim SidVal As Double = TanVec.X * (VtxPnt.Y - FltPnt.Y) - TanVec.Y * (VtxPnt.X - FltPnt.X)
                    Dim OfsVal As Double = ExtMath.Distance(FltPnt, VtxPnt, False) * If(SidVal > 0, -1, 1)
                    Dim ElvDif As Double = VtxPnt.Z - BasCrv.GetPointAtParameter(PrmVal).Z
                    EchoString(ActEdt, String.Format("DS> Vertex {0}: Offset {1:0.000}, Elevation Difference {2:0.000}", VtxIdx + 1, OfsVal, ElvDif))
                    ' The comparison uses magnitudes but keeps the signed value, so the largest
                    ' offset also shows its side.
                    If Math.Abs(OfsVal) > Math.Abs(MaxOfs) Then MaxOfs = OfsVal
                    If Math.Abs(ElvDif) > Math.Abs(MaxElv) Then MaxElv = ElvDif
                Next
            End Using
            EchoString(ActEdt, String.Format("DS> Largest Offset {0:0.000}, Largest Elevation Difference {1:0.000}", MaxOfs, MaxElv))
            WrkTrn.Commit()
        End Using
    End Sub

    ''' <summary>Command: lists a path's type, vertices, arcs, plan and 3D length, elevation range, steepest grade and area.</summary>
    Public Sub Stats()
        SetCommandHelp(ActEdt, "")
        Dim PthOid As ObjectId = PathPick("Select Path:")
        If PthOid.IsNull Then Exit Sub
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim PthCrv As Curve = DirectCast(WrkTrn.GetObject(PthOid, OpenMode.ForRead), Curve)
            Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv)
            ' A closed path has a closing segment back to vertex 0, so it has as many segments as
            ' vertices; the Mod wraps the last segment's end to vertex 0.
            Dim SegCnt As Integer = If(PthCrv.Closed, VtxLst.Count, VtxLst.Count - 1), MaxGrd As Double = 0
            For SegIdx As Integer = 0 To SegCnt - 1
                Dim BegPnt As Point3d = VtxLst(SegIdx).Point, EndPnt As Point3d = VtxLst((SegIdx + 1) Mod VtxLst.Count).Point
                Dim RunDst As Double = ExtMath.Distance(BegPnt, EndPnt, False)
                ' The grade is rise over plan run times 100, so a rise of 1.5 over 50 gives 3;
                ' segments with no plan length (vertical) are skipped.
                If RunDst > 0 Then MaxGrd = Math.Max(MaxGrd, Math.Abs(EndPnt.Z - BegPnt.Z) / RunDst * 100)
            Next
            ' Arcs counts the vertices with a nonzero bulge among the first SegCnt, since a
            ' vertex's bulge shapes the segment that starts at it; the last vertex of an open path
            ' is therefore left out.
            Dim StaDic As New Dictionary(Of String, String) From {
                {"Type", PthCrv.GetType.Name}, {"Vertices", VtxLst.Count.ToString}, {"Closed", PthCrv.Closed.ToString},
                {"Arcs", VtxLst.Take(SegCnt).Count(Function(VtxObj) VtxObj.Bulge <> 0).ToString},
                {"Length 2D", SupExtCurve.Length2D(PthCrv).ToString("0.000")},
                {"Length 3D", PthCrv.GetDistanceAtParameter(PthCrv.EndParam).ToString("0.000")},
                {"Lowest Elevation", VtxLst.Min(Function(VtxObj) VtxObj.Point.Z).ToString("0.000")},
                {"Highest Elevation", VtxLst.Max(Function(VtxObj) VtxObj.Point.Z).ToString("0.000")},
                {"Steepest Grade %", MaxGrd.ToString("0.000")},
                {"Area", If(PthCrv.Closed, PthCrv.Area.ToString("0.000"), "-")}}
            ' The grid is used only to format the listing and is disposed after output.
            Using StaGrd As New DataGridView
                StaGrd.FillFromDictionary(StaDic)
                StaGrd.PromptOutput()
            End Using
            WrkTrn.Commit()
        End Using
    End Sub

End Module
