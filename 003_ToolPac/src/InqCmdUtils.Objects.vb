Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>Inquiry commands on the drawing's objects: counts, closest objects, profile sections and rectangles.</summary>
Partial Public Module InqCmdUtils

    ' The objects of a selection (the prompt's own, or the implied one for a pick-set command); empty when none.
    Private Function AskIds(ByVal PmtStr As String, Optional ByVal DxfNam As String = Nothing) As ObjectId()
        Dim SelFlt As SelectionFilter = If(DxfNam Is Nothing, Nothing, New SelectionFilter({New TypedValue(0, DxfNam)}))
        Dim SelRes As PromptSelectionResult = ActEdt().GetSelection(New PromptSelectionOptions With {.MessageForAdding = vbLf & PmtStr}, SelFlt)
        Return If(SelRes.Status = PromptStatus.OK, SelRes.Value.GetObjectIds, New ObjectId() {})
    End Function

    ''' <summary>InqCntLay: the selected objects counted by layer.</summary>
    Public Sub CountBylayer()
        Dim SelIds As ObjectId() = AskIds("DS> Select Objects to Count: ")
        If SelIds.Length = 0 Then Exit Sub
        Using ThisTrx As Transaction = ActDwg.TransactionManager.StartTransaction
            ' Selected ids become their layer names, grouped so each distinct name appears once
            ' with its count, then ordered by name as text.
            For Each LayGrp In SelIds.Select(Function(Oid) CType(ThisTrx.GetObject(Oid, OpenMode.ForRead), Entity).Layer).GroupBy(Function(LayNam) LayNam).OrderBy(Function(Grp) Grp.Key)
                EchoString(ActEdt, "DS> " & LayGrp.Key & ": " & LayGrp.Count)
            Next
            ThisTrx.Commit()
        End Using
        ' The total is the selection size, which equals the sum of the per-layer counts above.
        EchoString(ActEdt, "DS> Total: " & SelIds.Length)
    End Sub

    ''' <summary>InqDwgSta: the drawing's table counts and the objects of each space by type.</summary>
    Public Sub DrawingReport()
        Dim Dbs As Database = ActDwg
        EchoString(ActEdt, "DS> Drawing: " & Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Name)
        Using ThisTrx As Transaction = Dbs.TransactionManager.StartTransaction
            ' Counts a symbol table's records by enumerating its ids, without opening any record.
            Dim TblCnt = Function(TblId As ObjectId) CType(ThisTrx.GetObject(TblId, OpenMode.ForRead), SymbolTable).Cast(Of ObjectId).Count
            ' Every block table record is opened once and reused, both for the block count and for
            ' walking the layout spaces.
            Dim BtrLst As List(Of BlockTableRecord) = CType(ThisTrx.GetObject(Dbs.BlockTableId, OpenMode.ForRead), BlockTable).Cast(Of ObjectId).Select(Function(Oid) CType(ThisTrx.GetObject(Oid, OpenMode.ForRead), BlockTableRecord)).ToList
            ' Blocks leave out layout spaces (model and paper) and anonymous blocks.
            EchoString(ActEdt, "DS> Layers: " & TblCnt(Dbs.LayerTableId) & "  Linetypes: " & TblCnt(Dbs.LinetypeTableId) & "  Text Styles: " & TblCnt(Dbs.TextStyleTableId) &
                       "  Dim Styles: " & TblCnt(Dbs.DimStyleTableId) & "  Blocks: " & BtrLst.Where(Function(Btr) Not Btr.IsLayout AndAlso Not Btr.IsAnonymous).Count)
            For Each Btr As BlockTableRecord In BtrLst.Where(Function(Rec) Rec.IsLayout)
                Dim TypLst = Btr.Cast(Of ObjectId).Select(Function(Oid) Oid.ObjectClass.DxfName).GroupBy(Function(TypNam) TypNam).OrderBy(Function(Grp) Grp.Key).Select(Function(Grp) Grp.Key & " " & Grp.Count)
                ' An empty space prints its count with no type list in parentheses.
                EchoString(ActEdt, "DS> " & Btr.Name & ": " & Btr.Cast(Of ObjectId).Count & " Objects" & If(TypLst.Any, " (" & String.Join(", ", TypLst) & ")", ""))
            Next
            ThisTrx.Commit()
        End Using
    End Sub

    ' The point of an object nearest to Pnt: on a curve, a point's position, else within its extents.
    Private Function NearPoint(ByVal Ent As Entity, ByVal Pnt As Point3d) As Point3d
        If TypeOf Ent Is DBPoint Then Return CType(Ent, DBPoint).Position
        ' Extend is False, so the point lies on the curve itself and not on its extension.
        If TypeOf Ent Is Curve Then Return CType(Ent, Curve).GetClosestPointTo(Pnt, False)
        Dim Ext As Extents3d = Ent.GeometricExtents
        ' Clamps each coordinate of Pnt into the bounding box; e.g. Pnt (15, -2, 0) with extents
        ' (0,0,0)-(10,5,0) gives (10,0,0), and a point inside the box gives itself (distance 0).
        Return New Point3d(Math.Min(Math.Max(Pnt.X, Ext.MinPoint.X), Ext.MaxPoint.X), Math.Min(Math.Max(Pnt.Y, Ext.MinPoint.Y), Ext.MaxPoint.Y), Math.Min(Math.Max(Pnt.Z, Ext.MinPoint.Z), Ext.MaxPoint.Z))
    End Function

    ' Tells the object among the ids nearest to the point, and selects it.
    Private Sub ShowNearest(ByVal Ids As IEnumerable(Of ObjectId), ByVal Pnt As Point3d)
        Using ThisTrx As Transaction = ActDwg.TransactionManager.StartTransaction
            ' Pairs each entity with its nearest point and takes the smallest distance; OrderBy is
            ' stable, so on a tie the earlier id wins, and with no ids FirstOrDefault gives a
            ' default tuple whose Ent is Nothing.
            Dim Bst = Ids.Select(Function(Oid) CType(ThisTrx.GetObject(Oid, OpenMode.ForRead), Entity)).Select(Function(Ent) (Ent:=Ent, Pnt:=NearPoint(Ent, Pnt))).OrderBy(Function(Cnd) Cnd.Pnt.DistanceTo(Pnt)).FirstOrDefault
            If Bst.Ent Is Nothing Then
                EchoString(ActEdt, "DS> No objects found !")
            Else
                EchoString(ActEdt, "DS> Closest: " & Bst.Ent.GetType.Name & " [" & Bst.Ent.Handle.ToString & "] Layer " & Bst.Ent.Layer & "  Distance: " & Fmt(Bst.Pnt.DistanceTo(Pnt)) & "  At: " & FmtPnt(Bst.Pnt))
                ' Making the result the pick-first set lets a following command act on it
                ' directly.
                ActEdt().SetImpliedSelection({Bst.Ent.ObjectId})
            End If
            ThisTrx.Commit()
        End Using
    End Sub

    ''' <summary>InqObjClo: the object of the current space nearest to a picked point.</summary>
    Public Sub ClosestObject()
        Dim WrkPnt As Point3d? = AskPnt("DS> Point to Search From: ")
        If Not WrkPnt.HasValue Then Exit Sub
        Dim SpcIds As List(Of ObjectId)
        Using ThisTrx As Transaction = ActDwg.TransactionManager.StartTransaction
            ' Only the ids are gathered here; ShowNearest opens the objects again in its own
            ' transaction.
            SpcIds = CType(ThisTrx.GetObject(ActDwg.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).ToList
            ThisTrx.Commit()
        End Using
        ShowNearest(SpcIds, WrkPnt.Value)
    End Sub

    ''' <summary>InqPntClo: of the selected objects, the one nearest to a picked point.</summary>
    Public Sub ClosestTo()
        ' The selection comes first and the point second; cancelling either ends the command
        ' without output.
        Dim SelIds As ObjectId() = AskIds("DS> Select Objects to Search: ")
        If SelIds.Length = 0 Then Exit Sub
        Dim WrkPnt As Point3d? = AskPnt("DS> Point to Search From: ")
        If WrkPnt.HasValue Then ShowNearest(SelIds, WrkPnt.Value)
    End Sub

    ''' <summary>InqObjTwo: the shortest distance between two curves and where it falls on each.</summary>
    Public Sub ClosestTwoObjects()
        Dim Oid(1) As ObjectId
        For Idx As Integer = 0 To 1
            Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select " & If(Idx = 0, "First", "Second") & " Object: ")
            EntOpt.SetRejectMessage(vbLf & "DS> Select a curve only !")
            EntOpt.AddAllowedClass(GetType(Curve), False)
            Dim EntRes As PromptEntityResult = ActEdt().GetEntity(EntOpt)
            If EntRes.Status <> PromptStatus.OK Then Exit Sub
            Oid(Idx) = EntRes.ObjectId
        Next
        Using ThisTrx As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim CrvOne As Curve = CType(ThisTrx.GetObject(Oid(0), OpenMode.ForRead), Curve), CrvTwo As Curve = CType(ThisTrx.GetObject(Oid(1), OpenMode.ForRead), Curve)
            ' From samples along the first curve, project back and forth until the pair settles; keep the nearest pair.
            Dim BstOne As Point3d, BstTwo As Point3d, BstDis As Double = Double.MaxValue
            For Smp As Integer = 0 To 64
                ' Samples 65 parameters, both ends included; e.g. StartParam 0, EndParam 4, Smp 16
                ' gives parameter 1.
                Dim PntOne As Point3d = CrvOne.GetPointAtParameter(CrvOne.StartParam + (CrvOne.EndParam - CrvOne.StartParam) * Smp / 64), PntTwo As Point3d
                ' Alternating projections onto the two curves bring the pair to a local minimum of
                ' the distance; starting from many samples makes it less likely to stop at a
                ' minimum that is not the smallest.
                For Itr As Integer = 1 To 20
                    PntTwo = CrvTwo.GetClosestPointTo(PntOne, False)
                    PntOne = CrvOne.GetClosestPointTo(PntTwo, False)
                Next
                ' The loop always runs, so BstDis is replaced by a real distance.
                If PntOne.DistanceTo(PntTwo) < BstDis Then BstDis = PntOne.DistanceTo(PntTwo) : BstOne = PntOne : BstTwo = PntTwo
            Next
            EchoString(ActEdt, "DS> Closest Distance: " & Fmt(BstDis) & "  First At: " & FmtPnt(BstOne) & "  Second At: " & FmtPnt(BstTwo))
            ThisTrx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Section properties of a closed polyline profile (arcs taken as 16 chords each): area, perimeter, centroid,
    ''' the second moments about the centroid axes and the radii of gyration. Nothing when it is not closed.
    ''' </summary>
    Friend Function ProfileData(ByVal Pol As Polyline) As Dictionary(Of String, Double)
        Dim VtxCnt As Integer = Pol.NumberOfVertices
        ' Accepts a polyline that is flagged closed, or one with more than two vertices whose last
        ' vertex exactly equals its first.
        If Not Pol.Closed AndAlso Not (VtxCnt > 2 AndAlso Pol.GetPoint3dAt(0).DistanceTo(Pol.GetPoint3dAt(VtxCnt - 1)) = 0) Then Return Nothing
        Dim PntLst As New List(Of Point3d)
        For Idx As Integer = 0 To VtxCnt - 1
            ' A straight segment contributes only its start vertex, and an arc contributes 16
            ' points at parameters Idx + k/16; the final vertex of an open polyline has no segment
            ' after it, so it contributes only itself.
            Dim SubCnt As Integer = If(Pol.GetBulgeAt(Idx) = 0 OrElse (Idx = VtxCnt - 1 AndAlso Not Pol.Closed), 1, 16)
            For SubIdx As Integer = 0 To SubCnt - 1
                PntLst.Add(Pol.GetPointAtParameter(Idx + SubIdx / SubCnt))
            Next
        Next
        Dim Are, Cnx, Cny, Ixx, Iyy, Ixy As Double
        For Idx As Integer = 0 To PntLst.Count - 1
            ' The index wraps, so the last point joins back to the first and closes the ring.
            Dim P0 As Point3d = PntLst(Idx), P1 As Point3d = PntLst((Idx + 1) Mod PntLst.Count)
            ' Sums over the edges (Green's theorem): Crs is twice a signed triangle area; for the
            ' unit square (0,0),(1,0),(1,1),(0,1) this gives Are 1, Cnx 0.5 after division, and
            ' Ixx about the origin 1/3.
            Dim Crs As Double = P0.X * P1.Y - P1.X * P0.Y
            Are += Crs / 2 : Cnx += (P0.X + P1.X) * Crs / 6 : Cny += (P0.Y + P1.Y) * Crs / 6
            Ixx += (P0.Y ^ 2 + P0.Y * P1.Y + P1.Y ^ 2) * Crs / 12
            Iyy += (P0.X ^ 2 + P0.X * P1.X + P1.X ^ 2) * Crs / 12
            Ixy += (P0.X * P1.Y + 2 * P0.X * P0.Y + 2 * P1.X * P1.Y + P1.X * P0.Y) * Crs / 24
        Next
        ' A ring with zero net area has no centroid, so Nothing is returned before any division by
        ' Are.
        If Are = 0 Then Return Nothing
        Cnx /= Are : Cny /= Are
        ' A clockwise ring makes every sum negative; multiplying by the sign makes area and
        ' moments positive, while the centroid ratios are unaffected.
        Dim Sgn As Double = Math.Sign(Are)
        Are *= Sgn
        ' Parallel-axis shift to the centroid: for the unit square, Ixx = 1/3 - 1 * 0.5^2 = 1/12,
        ' and Ixy = 1/4 - 0.25 = 0.
        Ixx = Ixx * Sgn - Are * Cny ^ 2 : Iyy = Iyy * Sgn - Are * Cnx ^ 2 : Ixy = Ixy * Sgn - Are * Cnx * Cny
        ' The perimeter is the exact length along the polyline, arcs included, unlike the
        ' chord-based area and moments.
        Return New Dictionary(Of String, Double) From {{"Area", Are}, {"Perimeter", Pol.GetDistanceAtParameter(Pol.EndParam)}, {"Centroid X", Cnx}, {"Centroid Y", Cny},
            {"Ixx", Ixx}, {"Iyy", Iyy}, {"Ixy", Ixy}, {"Radius X", Math.Sqrt(Ixx / Are)}, {"Radius Y", Math.Sqrt(Iyy / Are)}}
    End Function

    ''' <summary>InqProPrp: the section properties of a picked closed polyline.</summary>
    Public Sub ProfileProps()
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Closed Polyline Profile: ")
        EntOpt.SetRejectMessage(vbLf & "DS> Select a polyline only !")
        ' Only an exact Polyline is accepted; derived classes are rejected.
        EntOpt.AddAllowedClass(GetType(Polyline), True)
        Dim EntRes As PromptEntityResult = ActEdt().GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Using ThisTrx As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim PrpLst As Dictionary(Of String, Double) = ProfileData(CType(ThisTrx.GetObject(EntRes.ObjectId, OpenMode.ForRead), Polyline))
            ' Nothing covers both failure cases of ProfileData: a ring that is not closed and one
            ' with zero area.
            If PrpLst Is Nothing Then
                EchoString(ActEdt, "DS> The profile must be closed and have an area !")
            Else
                For Each Prp In PrpLst
                    EchoString(ActEdt, "DS> " & Prp.Key & ": " & Fmt(Prp.Value))
                Next
            End If
            ThisTrx.Commit()
        End Using
    End Sub

    ''' <summary>InqRecLst: the selected rectangular polylines counted by size (longer side first).</summary>
    Public Sub RectangleList()
        ' Filters on group code 0, so only lightweight polylines can be selected.
        Dim SelIds As ObjectId() = AskIds("DS> Select Rectangles: ", "LWPOLYLINE")
        If SelIds.Length = 0 Then Exit Sub
        Dim SizLst As New SortedDictionary(Of String, Integer), OthCnt As Integer
        Using ThisTrx As Transaction = ActDwg.TransactionManager.StartTransaction
            For Each Pol As Polyline In SelIds.Select(Function(Oid) ThisTrx.GetObject(Oid, OpenMode.ForRead))
                Dim Pts As List(Of Point3d) = Enumerable.Range(0, Pol.NumberOfVertices).Select(Function(Idx) Pol.GetPoint3dAt(Idx)).ToList
                ' An explicit closing vertex that repeats the first is dropped, leaving four
                ' corners.
                If Pts.Count = 5 AndAlso Pts(4).DistanceTo(Pts(0)) = 0 Then Pts.RemoveAt(4)
                ' Side Idx is the vector from corner Idx to the next corner, wrapping from 3 back
                ' to 0.
                Dim Sid = Function(Idx As Integer) Pts((Idx + 1) Mod 4) - Pts(Idx)
                ' Needs four corners, a closed ring (by flag or by a repeated vertex), no arcs,
                ' and every side non-zero with each pair of neighbouring sides perpendicular
                ' within a cosine of 1e-6.
                If Pts.Count = 4 AndAlso (Pol.Closed OrElse Pol.NumberOfVertices = 5) AndAlso Not Pol.HasBulges AndAlso
                    Enumerable.Range(0, 4).All(Function(Idx) Sid(Idx).Length > 0 AndAlso Math.Abs(Sid(Idx).DotProduct(Sid((Idx + 1) Mod 4))) <= 0.000001 * Sid(Idx).Length * Sid((Idx + 1) Mod 4).Length) Then
                    ' Longer side first, so a 5 by 10 and a 10 by 5 rectangle share one key; keys
                    ' sort as text, not as numbers.
                    Dim SizKey As String = Fmt(Math.Max(Sid(0).Length, Sid(1).Length)) & " x " & Fmt(Math.Min(Sid(0).Length, Sid(1).Length))
                    SizLst(SizKey) = If(SizLst.ContainsKey(SizKey), SizLst(SizKey), 0) + 1
                Else
                    OthCnt += 1
                End If
            Next
            ThisTrx.Commit()
        End Using
        For Each Siz In SizLst
            EchoString(ActEdt, "DS> " & Siz.Key & ": " & Siz.Value)
        Next
        ' The rectangle total is the sum of the per-size counts.
        EchoString(ActEdt, "DS> Rectangles: " & SizLst.Values.Sum & "  Others: " & OthCnt)
    End Sub

End Module
