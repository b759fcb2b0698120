Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Path geometry commands: audit, marks along a path, arcs turned into chords and back, plan and
''' elevation scaling, and paths selected by kind or length.
''' </summary>
Partial Public Module PathCmdUtils

    ''' <summary>
    ''' Command: audits the selected paths for repeated vertices (zero-length segments) and reversals
    ''' (a segment doubling back along the one before) and reports them; Fix removes the repeats.
    ''' </summary>
    Public Sub Audit()
        SetCommandHelp(ActEdt, "")
        Dim KeyOpt As New PromptKeywordOptions(vbCrLf & "DS> Audit:")
        KeyOpt.Keywords.Add("Report") : KeyOpt.Keywords.Add("Fix")
        KeyOpt.Keywords.Default = "Report"
        Dim KeyRes As PromptResult = ActEdt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PthIds As ObjectId() = PathSet()
        If PthIds Is Nothing Then Exit Sub
        Dim BadCnt As Integer = 0
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each PthOid As ObjectId In PthIds
                ' Each path is opened for write even in Report mode, because with Fix the same
                ' pass may rewrite it.
                Dim PthCrv As Curve = DirectCast(WrkTrn.GetObject(PthOid, OpenMode.ForWrite), Curve)
                Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv), VtxCnt As Integer = VtxLst.Count
                ' A repeat sits on the vertex after it (on a closed path the last one may sit on the first).
                Dim DupLst As List(Of Vertex3d) = VtxLst.Where(Function(VtxObj, VtxIdx) (VtxIdx < VtxCnt - 1 OrElse PthCrv.Closed) AndAlso
                    ExtMath.Distance(VtxObj.Point, VtxLst((VtxIdx + 1) Mod VtxCnt).Point, True) < 0.000001).ToList
                ' This is the vertex list without the repeats. Reversals are looked for in this
                ' list so that a zero-length segment never gives a zero vector to normalise.
                Dim CleLst As List(Of Vertex3d) = VtxLst.Except(DupLst).ToList, RevCnt As Integer = 0
                ' Only the inner vertices of the cleaned list are tested. On a closed path, the
                ' turn at the first vertex, across the closing segment, is not examined.
                For VtxIdx As Integer = 1 To CleLst.Count - 2
                    Dim InnVec As Vector3d = CleLst(VtxIdx - 1).Point.GetVectorTo(CleLst(VtxIdx).Point)
                    Dim OutVec As Vector3d = CleLst(VtxIdx).Point.GetVectorTo(CleLst(VtxIdx + 1).Point)
                    ' Opposite unit vectors have a dot product of -1. The limit -0.999999 catches
                    ' a doubling back within about 0.08 degrees of straight back, since 1 -
                    ' cos(0.0014 rad) ≈ 0.000001.
                    If InnVec.GetNormal.DotProduct(OutVec.GetNormal) < -0.999999 Then RevCnt += 1
                Next
                If DupLst.Count + RevCnt = 0 Then Continue For
                BadCnt += 1
                EchoString(ActEdt, String.Format("DS> Path {0}: {1} Repeated Vertices, {2} Reversals", PthOid.Handle, DupLst.Count, RevCnt))
                ' Fix rewrites a path only when it has repeats. Reversals are reported but left in
                ' place.
                If KeyRes.StringResult = "Fix" AndAlso DupLst.Count > 0 Then SetData(PthCrv, CleLst)
            Next
            ' The transaction is committed in both modes; paths that were only reported are left
            ' unchanged.
            WrkTrn.Commit()
        End Using
        ' The summary counts faulty paths, not individual faults.
        EchoString(ActEdt, "DS> " & BadCnt & " of " & PthIds.Length & " Path(s) with Faults" & If(KeyRes.StringResult = "Fix", ", Repeated Vertices Removed.", "."))
    End Sub

    ''' <summary>Command: marks a path with a point every interval along it from its start, and one at its end.</summary>
    Public Sub Mark()
        SetCommandHelp(ActEdt, "")
        Dim PthOid As ObjectId = PathPick("Select Path:")
        If PthOid.IsNull Then Exit Sub
        Dim IntOpt As New PromptDoubleOptions(vbCrLf & "DS> Mark Interval:") With {.AllowZero = False, .AllowNegative = False}
        ' The last interval used is kept in the registry and offered as the default, which is 10
        ' the first time.
        IntOpt.DefaultValue = CDbl(RegGetValue("ToolPac", "PthMrkOpt", "MrkInt", 10.0))
        Dim IntRes As PromptDoubleResult = ActEdt.GetDouble(IntOpt)
        If IntRes.Status <> PromptStatus.OK Then Exit Sub
        ' The interval is stored only once a positive value has been accepted.
        RegPutValue("ToolPac", "PthMrkOpt", "MrkInt", IntRes.Value)
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim PthCrv As Curve = DirectCast(WrkTrn.GetObject(PthOid, OpenMode.ForRead), Curve)
            ' The marks go into the block table record that owns the path, so they land in the
            ' same space or block as the path.
            Dim OwnBtr As BlockTableRecord = DirectCast(WrkTrn.GetObject(PthCrv.OwnerId, OpenMode.ForWrite), BlockTableRecord)
            Dim MrkPts As List(Of Point3d) = PthCrv.Points(New PointParms(IntRes.Value))
            For Each MrkPnt As Point3d In MrkPts
                Dim MrkObj As New DBPoint(MrkPnt)
                OwnBtr.AppendEntity(MrkObj)
                ' Each new point must be registered with the transaction so that it is committed
                ' with it.
                WrkTrn.AddNewlyCreatedDBObject(MrkObj, True)
            Next
            WrkTrn.Commit()
            EchoString(ActEdt, "DS> " & MrkPts.Count & " Mark(s) Placed.")
        End Using
    End Sub

    ''' <summary>Command: replaces every arc segment of the selected paths by equal chords, the number given per arc.</summary>
    Public Sub RemoveArcs()
        SetCommandHelp(ActEdt, "")
        Dim SegOpt As New PromptIntegerOptions(vbCrLf & "DS> Chords per Arc:") With {.AllowZero = False, .AllowNegative = False}
        SegOpt.DefaultValue = CInt(RegGetValue("ToolPac", "PthRemArc", "SegCnt", 8))
        Dim SegRes As PromptIntegerResult = ActEdt.GetInteger(SegOpt)
        If SegRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PthIds As ObjectId() = PathSet()
        If PthIds Is Nothing Then Exit Sub
        ' The chord count is stored only after paths have actually been selected.
        RegPutValue("ToolPac", "PthRemArc", "SegCnt", SegRes.Value)
        Dim ArcCnt As Integer = 0
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each PthOid As ObjectId In PthIds
                Dim PthCrv As Curve = DirectCast(WrkTrn.GetObject(PthOid, OpenMode.ForWrite), Curve)
                Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv), NewLst As New List(Of Vertex3d)
                For VtxIdx As Integer = 0 To VtxLst.Count - 1
                    Dim BegPnt As Point3d = VtxLst(VtxIdx).Point, BlgVal As Double = VtxLst(VtxIdx).Bulge
                    ' Every vertex goes in as a plain point, dropping its bulge. An arc's end
                    ' vertex arrives as the next iteration's start vertex, or on a closed path as
                    ' the first vertex.
                    NewLst.Add(New Vertex3d(BegPnt))
                    ' Straight segments need nothing more. Neither does the last vertex of an open
                    ' path, which starts no segment.
                    If BlgVal = 0 OrElse (VtxIdx = VtxLst.Count - 1 AndAlso Not PthCrv.Closed) Then Continue For
                    ' The centre lies square off the chord's middle by chord x (1 - b²) / 4b, on the left for a positive bulge.
                    Dim ChdVec As Vector3d = BegPnt.GetVectorTo(VtxLst((VtxIdx + 1) Mod VtxLst.Count).Point)
                    ' For a bulge of 1 (a semicircle) the factor is 0 and the centre is the
                    ' chord's middle. For a bulge of 0.5 on a plan chord of 10, the offset is 10 x
                    ' 0.75 / 2 = 3.75 to the left. The perpendicular uses only X and Y, so the
                    ' offset scales with the plan length.
                    Dim CenPnt As Point3d = BegPnt + ChdVec * 0.5 + New Vector3d(-ChdVec.Y, ChdVec.X, 0) * ((1 - BlgVal * BlgVal) / (4 * BlgVal))
                    ' This is the start point as seen from the centre, in plan; turning it about
                    ' the centre gives the points along the arc.
                    Dim RadX As Double = BegPnt.X - CenPnt.X, RadY As Double = BegPnt.Y - CenPnt.Y
                    ' The loop adds the N - 1 inner points. With one chord per arc, the arc simply
                    ' becomes its chord.
                    For SegIdx As Integer = 1 To SegRes.Value - 1
                        ' An arc sweeps 4 atan(bulge), signed, and step SegIdx turns SegIdx/N of
                        ' that. For example, bulge 1 with 4 chords turns by 45, 90 and 135
                        ' degrees.
                        Dim RotAng As Double = 4 * Math.Atan(BlgVal) * SegIdx / SegRes.Value
                        ' This is a plan rotation of the radius about the centre. Z rises evenly
                        ' per chord along the original chord, so a sloping arc keeps its overall
                        ' rise.
                        NewLst.Add(New Vertex3d(New Point3d(CenPnt.X + RadX * Math.Cos(RotAng) - RadY * Math.Sin(RotAng),
                            CenPnt.Y + RadX * Math.Sin(RotAng) + RadY * Math.Cos(RotAng), BegPnt.Z + ChdVec.Z * SegIdx / SegRes.Value)))
                    Next
                    ArcCnt += 1
                Next
                ' Every path is rewritten, whether or not it had arcs.
                SetData(PthCrv, NewLst)
            Next
            WrkTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & ArcCnt & " Arc(s) Removed.")
    End Sub

    ''' <summary>
    ''' Command: gives the selected paths their arcs back: each run of three or more equal straight
    ''' chords turning by the same angle (so on one circle) becomes one arc segment.
    ''' </summary>
    Public Sub RestoreArcs()
        SetCommandHelp(ActEdt, "")
        Dim PthIds As ObjectId() = PathSet()
        If PthIds Is Nothing Then Exit Sub
        Dim ArcCnt As Integer = 0
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each PthOid As ObjectId In PthIds
                Dim PthCrv As Curve = DirectCast(WrkTrn.GetObject(PthOid, OpenMode.ForWrite), Curve)
                ' 3D polylines are left as they are, since they hold no bulges.
                If TypeOf PthCrv Is Polyline3d Then Continue For
                Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv), NewLst As New List(Of Vertex3d)
                Dim VtxIdx As Integer = 0
                Do While VtxIdx < VtxLst.Count
                    ' The run's first vertex is kept. Its bulge is set below on this same object,
                    ' so the change shows in NewLst too.
                    NewLst.Add(VtxLst(VtxIdx))
                    Dim SwpAng As Double, EndIdx As Integer = ChordRun(VtxLst, VtxIdx, SwpAng)
                    ' A run needs at least three chords, that is two matching turns, to become an
                    ' arc. A run turning a full circle or more is left alone, since a single bulge
                    ' tan(sweep/4) cannot describe it.
                    If EndIdx - VtxIdx >= 3 AndAlso Math.Abs(SwpAng) < 2 * Math.PI Then
                        ' Four chords made by RemoveArcs from a semicircle turn 45 degrees at each
                        ' inner vertex. The sweep is then 4 x 45 = 180 degrees and the bulge
                        ' tan(45°) = 1, the original value.
                        VtxLst(VtxIdx).Bulge = Math.Tan(SwpAng / 4)
                        ArcCnt += 1
                        ' Jumping to the run's end drops its inner vertices. The end vertex is
                        ' added on the next pass and may start a run of its own.
                        VtxIdx = EndIdx
                    Else
                        VtxIdx += 1
                    End If
                Loop
                SetData(PthCrv, NewLst)
            Next
            WrkTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & ArcCnt & " Arc(s) Restored.")
    End Sub

    ' The last vertex of the run of straight chords from BegIdx with the first chord's plan length and
    ' the same turn at every inner vertex; SwpAng gets the run's total turn (the arc's signed sweep).
    Private Function ChordRun(ByVal VtxLst As List(Of Vertex3d), ByVal BegIdx As Integer, ByRef SwpAng As Double) As Integer
        Dim EndIdx As Integer = BegIdx + 1, TrnAng As Double = 0
        ' With no chord from BegIdx, or an arc there, the run is empty, and the caller's
        ' three-chord test rejects it.
        If EndIdx >= VtxLst.Count OrElse VtxLst(BegIdx).Bulge <> 0 Then SwpAng = 0 : Return BegIdx
        Dim ChdLen As Double = ExtMath.Distance(VtxLst(BegIdx).Point, VtxLst(EndIdx).Point, False)
        ' The run grows while another vertex follows and the chord from EndIdx is straight. It
        ' never wraps past the last vertex of a closed path.
        Do While EndIdx + 1 < VtxLst.Count AndAlso VtxLst(EndIdx).Bulge = 0
            Dim PntA As Point3d = VtxLst(EndIdx - 1).Point, PntB As Point3d = VtxLst(EndIdx).Point, PntC As Point3d = VtxLst(EndIdx + 1).Point
            Dim InnX As Double = PntB.X - PntA.X, InnY As Double = PntB.Y - PntA.Y, OutX As Double = PntC.X - PntB.X, OutY As Double = PntC.Y - PntB.Y
            ' This is the signed plan turn at EndIdx, taken from the cross and dot products of the
            ' incoming and outgoing chords. It is positive to the left and lies within -π to π.
            Dim NxtAng As Double = Math.Atan2(InnX * OutY - InnY * OutX, InnX * OutX + InnY * OutY)
            ' The turn at the first inner vertex is the one every later vertex must match.
            If EndIdx = BegIdx + 1 Then TrnAng = NxtAng
            ' The run stops at a straight-through vertex, at a turn differing by more than 1e-6
            ' rad, or at a chord whose plan length is off by more than a millionth. EndIdx then
            ' stays at the last vertex the run covers.
            If Math.Abs(NxtAng) < 0.000000001 OrElse Math.Abs(NxtAng - TrnAng) > 0.000001 OrElse
                Math.Abs(ExtMath.Distance(PntB, PntC, False) - ChdLen) > 0.000001 * ChdLen Then Exit Do
            EndIdx += 1
        Loop
        ' The sweep counts one turn per chord, not per inner vertex, because each chord subtends
        ' the same angle as the turn between neighbours. For example, 4 chords turning 22.5
        ' degrees each sweep 90 degrees.
        SwpAng = (EndIdx - BegIdx) * TrnAng
        Return EndIdx
    End Function

    ''' <summary>
    ''' Command: scales the selected paths about a base point, in plan by one factor and in elevation
    ''' by another (a vertical exaggeration); arcs keep their bulges.
    ''' </summary>
    Public Sub Scale()
        SetCommandHelp(ActEdt, "")
        Dim PthIds As ObjectId() = PathSet()
        If PthIds Is Nothing Then Exit Sub
        Dim BasRes As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbCrLf & "DS> Base Point:"))
        If BasRes.Status <> PromptStatus.OK Then Exit Sub
        ' Zero is refused for the plan factor. A negative factor negates X and Y alike, which is a
        ' half turn in plan, so bulge signs stay valid.
        Dim HorOpt As New PromptDoubleOptions(vbCrLf & "DS> Horizontal Scale Factor:") With {.AllowZero = False}
        HorOpt.DefaultValue = CDbl(RegGetValue("ToolPac", "PthSclOpt", "HorScl", 1.0))
        Dim HorRes As PromptDoubleResult = ActEdt.GetDouble(HorOpt)
        If HorRes.Status <> PromptStatus.OK Then Exit Sub
        ' The vertical factor accepts zero, which flattens the paths to the base point's
        ' elevation.
        Dim VerOpt As New PromptDoubleOptions(vbCrLf & "DS> Vertical Scale Factor:")
        VerOpt.DefaultValue = CDbl(RegGetValue("ToolPac", "PthSclOpt", "VerScl", 1.0))
        Dim VerRes As PromptDoubleResult = ActEdt.GetDouble(VerOpt)
        If VerRes.Status <> PromptStatus.OK Then Exit Sub
        ' Both factors are stored only after every prompt has succeeded.
        RegPutValue("ToolPac", "PthSclOpt", "HorScl", HorRes.Value)
        RegPutValue("ToolPac", "PthSclOpt", "VerScl", VerRes.Value)
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each PthOid As ObjectId In PthIds
                Dim PthEnt As Entity = DirectCast(WrkTrn.GetObject(PthOid, OpenMode.ForWrite), Entity)
                Dim VtxLst As List(Of Vertex3d) = GetData(PthEnt)
                For Each VtxObj As Vertex3d In VtxLst
                    Dim OfsVec As Vector3d = BasRes.Value.GetVectorTo(VtxObj.Point)
                    ' With base (0,0,0) and factors 2 and 10, a vertex at (10,5,2) moves to
                    ' (20,10,20). Uniform plan scaling keeps each arc's shape, so bulges need no
                    ' change.
                    VtxObj.Point = BasRes.Value + New Vector3d(OfsVec.X * HorRes.Value, OfsVec.Y * HorRes.Value, OfsVec.Z * VerRes.Value)
                Next
                SetData(PthEnt, VtxLst)
            Next
            WrkTrn.Commit()
        End Using
        ' The count reports every selected path.
        EchoString(ActEdt, "DS> " & PthIds.Length & " Path(s) Scaled.")
    End Sub

    ''' <summary>
    ''' Command: selects the drawing's paths that are Closed, Open, or whose plan length lies in a
    ''' range (Length), as the pickfirst selection for the next command.
    ''' </summary>
    Public Sub SelectBy()
        SetCommandHelp(ActEdt, "")
        Dim KeyOpt As New PromptKeywordOptions(vbCrLf & "DS> Select Paths:")
        KeyOpt.Keywords.Add("Closed") : KeyOpt.Keywords.Add("Open") : KeyOpt.Keywords.Add("Length")
        ' The last selection method used is offered as the default.
        KeyOpt.Keywords.Default = CStr(RegGetValue("ToolPac", "PthSelCmd", "SelMth", "Closed"))
        Dim KeyRes As PromptResult = ActEdt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK Then Exit Sub
        RegPutValue("ToolPac", "PthSelCmd", "SelMth", KeyRes.StringResult)
        ' These bounds matter only for Length; the other methods ignore them.
        Dim MinLen As Double = 0, MaxLen As Double = Double.MaxValue
        If KeyRes.StringResult = "Length" Then
            ' The two bounds are not checked against each other, so a shortest length above the
            ' longest selects nothing.
            Dim MinRes As PromptDoubleResult = ActEdt.GetDouble(New PromptDoubleOptions(vbCrLf & "DS> Shortest Length:") With {.AllowNegative = False})
            If MinRes.Status <> PromptStatus.OK Then Exit Sub
            Dim MaxRes As PromptDoubleResult = ActEdt.GetDouble(New PromptDoubleOptions(vbCrLf & "DS> Longest Length:") With {.AllowNegative = False})
            If MaxRes.Status <> PromptStatus.OK Then Exit Sub
            MinLen = MinRes.Value : MaxLen = MaxRes.Value
        End If
        Dim SelIds As New List(Of ObjectId)
        ' This scans the whole drawing for entities of type PthTyp. If nothing is found, SelIds
        ' stays empty.
        Dim SelRes As PromptSelectionResult = ActEdt.SelectAll(New SelectionFilter({New TypedValue(CInt(DxfCode.Start), PthTyp)}))
        If SelRes.Status = PromptStatus.OK Then
            Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                For Each PthOid As ObjectId In SelRes.Value.GetObjectIds
                    Dim PthCrv As Curve = DirectCast(WrkTrn.GetObject(PthOid, OpenMode.ForRead), Curve)
                    ' The plan length is worked out for every path, though only Length uses it.
                    Dim PthLen As Double = SupExtCurve.Length2D(PthCrv)
                    Select Case KeyRes.StringResult
                        Case "Closed" : If PthCrv.Closed Then SelIds.Add(PthOid)
                        Case "Open" : If Not PthCrv.Closed Then SelIds.Add(PthOid)
                        ' Both bounds are inclusive.
                        Case Else : If PthLen >= MinLen AndAlso PthLen <= MaxLen Then SelIds.Add(PthOid)
                    End Select
                Next
                WrkTrn.Commit()
            End Using
        End If
        ' The result, even when empty, replaces the pickfirst selection, so the next command acts
        ' on these paths.
        ActEdt.SetImpliedSelection(SelIds.ToArray)
        EchoString(ActEdt, "DS> " & SelIds.Count & " Path(s) Selected.")
    End Sub

End Module
