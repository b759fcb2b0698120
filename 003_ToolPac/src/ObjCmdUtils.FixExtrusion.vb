' Asks the user for drawing objects of nine entity types and, inside one transaction, moves each
' one whose normal is not exactly the Z axis back onto a Z-axis normal. Objects that IsInverted
' accepts are mostly reset in place, with their key points or angles saved before the normal
' changes and written back afterwards. Other objects fill a shared Points list, and for Polyline2d
' a Bulges list and IsClosed flag too. Any object that ends its pass with Points is replaced by a
' new lightweight polyline when IsFlat passes, or otherwise by a 3D polyline. Each replacement
' takes the old ObjectId and the old object is erased.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry


Partial Public Module ObjCmdUtils


    ''' <summary>
    ''' Repairs each selected object whose normal is not the Z axis. Simple types are reset to
    ''' Vector3d.ZAxis in place. The others collect Points, and any object that ends with Points is
    ''' replaced at the end of the loop. ObjCnt1 counts every object handled; ObjCnt2 counts only
    ''' those replaced by 3D polylines.
    ''' </summary>
    Public Sub FixExtrusion()

        ' Clears the command help text before any prompting starts.
        Call SetCommandHelp(ActEdt, "")

        Call EchoString(ActEdt, "DS> Warning: Converts Non-Ortho Objects to 3dPolylines !!!", True)

        Dim TypedValues As New List(Of TypedValue)
        ' DxfCode.Start filters on DXF entity names, so the selection only offers these types;
        ' LWPOLYLINE arrives as Polyline, POLYLINE as Polyline2d, SOLID as Solid and TEXT as
        ' DBText in the type checks below.
        TypedValues.Add(New TypedValue(DxfCode.Start, "ARC,CIRCLE,INSERT,LINE,LWPOLYLINE,POINT,POLYLINE,SOLID,TEXT"))
        Dim InpFilter As New SelectionFilter(TypedValues.ToArray)

        ' If the user cancels or selects nothing, the status is not OK and the command ends with
        ' no transaction and no summary message.
        Dim PStatus As PromptSelectionResult = ActEdt.GetSelection(InpFilter)

        Dim ObjCnt1 As Integer
        Dim ObjCnt2 As Integer

        If PStatus.Status = PromptStatus.OK Then

            ' All edits, new entities and erasures share this one transaction, so nothing reaches
            ' the database until the Commit after the loop.
            Using Tx As Transaction = ActDbs.TransactionManager.StartTransaction

                For Each ObjId As ObjectId In PStatus.Value.GetObjectIds

                    ' Opened for read first; each branch upgrades to write only once it knows the
                    ' normal needs changing, so objects already on the Z axis are left alone.
                    Dim ObjEnt As Entity = Tx.GetObject(ObjId, OpenMode.ForRead)

                    ' Per-object state is reset on every pass, so an object with no collected
                    ' Points is never replaced.
                    Dim IsClosed As Boolean = False

                    Dim Bulges As New List(Of Double)
                    Dim Points As New List(Of Point3d)

                    If TypeOf ObjEnt Is Arc Then

                        Dim AArc As Arc = ObjEnt

                        Dim AVect As Vector3d = AArc.Normal

                        ' Vector3d.Equals is an exact comparison, so a normal that differs from Z
                        ' only by rounding still counts as off-axis.
                        If Not AVect.Equals(Vector3d.ZAxis) Then

                            AArc.UpgradeOpen()

                            ' Flipping the normal mirrors the arc's sweep direction. Saving the 3D
                            ' points first lets the angles be rebuilt from their 2D projections
                            ' after the flip.
                            If IsInverted(AArc.Normal) Then
                                Dim CenPnt As Point3d = AArc.Center
                                Dim StPnt As Point3d = AArc.StartPoint
                                Dim EnPnt As Point3d = AArc.EndPoint
                                AArc.Normal = Vector3d.ZAxis
                                ' Start and end are swapped to keep the same visible arc. For
                                ' example, with centre (0,0), start (10,0) and end (0,10), the new
                                ' StartAngle is the angle to (0,10), π/2, and the new EndAngle is
                                ' the angle to (10,0), 0.
                                AArc.StartAngle = To2D(CenPnt).GetVectorTo(To2D(EnPnt)).Angle
                                AArc.EndAngle = To2D(CenPnt).GetVectorTo(To2D(StPnt)).Angle
                            Else
                                ' A non-inverted arc is tessellated instead of edited. The
                                ' tolerance scales with size, so a radius of 10 gives 0.01. The
                                ' arc's own normal is left unchanged because the arc is erased
                                ' after its replacement is built.
                                Points = ExtCircularArc.Points(New CircularArc3d(AArc.StartPoint, SupExtArc.MidPoint(AArc), AArc.EndPoint), AArc.Radius * 0.001)
                                ' The endpoints are added explicitly so the replacement starts and
                                ' ends exactly where the arc did.
                                Points.Insert(0, AArc.StartPoint)
                                Points.Add(AArc.EndPoint)
                            End If

                            ObjCnt1 += 1

                        End If

                    Else

                        If TypeOf ObjEnt Is BlockReference Then

                            Dim ABRef As BlockReference = ObjEnt

                            Dim AVect As Vector3d = ABRef.Normal

                            If Not AVect.Equals(Vector3d.ZAxis) Then

                                ABRef.UpgradeOpen()

                                If IsInverted(ABRef.Normal) Then
                                    Dim AInsPnt As Point3d = ABRef.Position
                                    ABRef.Normal = Vector3d.ZAxis
                                    ABRef.Position = AInsPnt
                                    ' For an inverted block reference, the insertion point is kept
                                    ' and a quarter turn is added, so a rotation of 0 becomes
                                    ' about 1.5708 radians. A non-inverted reference is counted
                                    ' but not changed.
                                    ABRef.Rotation += (Math.PI / 2)
                                End If

                                ObjCnt1 += 1

                            End If

                        Else

                            If TypeOf ObjEnt Is Circle Then

                                Dim ACirc As Circle = ObjEnt

                                Dim AVect As Vector3d = ACirc.Normal

                                If Not AVect.Equals(Vector3d.ZAxis) Then

                                    ACirc.UpgradeOpen()

                                    ' Only a non-inverted circle is tessellated. Either way the
                                    ' circle's normal is then set to Z, even though a tessellated
                                    ' circle is replaced and erased anyway.
                                    If Not IsInverted(ACirc.Normal) Then
                                        Points = ExtCircularArc.Points(New CircularArc3d(ACirc.Center, ACirc.Normal, ACirc.Radius), ACirc.Radius * 0.001)
                                    End If

                                    ACirc.Normal = Vector3d.ZAxis

                                    ObjCnt1 += 1

                                End If

                            Else

                                If TypeOf ObjEnt Is Line Then

                                    Dim ALine As Line = ObjEnt

                                    Dim AVect As Vector3d = ALine.Normal

                                    If Not AVect.Equals(Vector3d.ZAxis) Then

                                        ALine.UpgradeOpen()

                                        ' The endpoints are saved before the flip and written
                                        ' back, so the line keeps its world position.
                                        If IsInverted(ALine.Normal) Then
                                            Dim StPnt As Point3d = ALine.StartPoint
                                            Dim EnPnt As Point3d = ALine.EndPoint
                                            ALine.Normal = Vector3d.ZAxis
                                            ALine.StartPoint = StPnt
                                            ALine.EndPoint = EnPnt
                                        Else
                                            ' A straight line needs no points between its ends.
                                            Points = New List(Of Point3d)
                                            Points.Insert(0, ALine.StartPoint)
                                            Points.Add(ALine.EndPoint)
                                        End If

                                        ' This runs on both branches; for the non-inverted case
                                        ' the line is still replaced by its two-point Points list.
                                        ALine.Normal = Vector3d.ZAxis()

                                        ObjCnt1 += 1

                                    End If

                                Else

                                    If TypeOf ObjEnt Is DBPoint Then

                                        Dim AVrtx As DBPoint = ObjEnt

                                        Dim AVect As Vector3d = AVrtx.Normal

                                        If Not AVect.Equals(Vector3d.ZAxis) Then

                                            AVrtx.UpgradeOpen()

                                            ' The position is re-assigned after the flip so the
                                            ' point stays at the same world coordinates.
                                            If IsInverted(AVrtx.Normal) Then
                                                Dim VrtxPnt As Point3d = AVrtx.Position
                                                AVrtx.Normal = Vector3d.ZAxis
                                                AVrtx.Position = VrtxPnt
                                            End If

                                            ObjCnt1 += 1

                                        End If

                                    Else

                                        If TypeOf ObjEnt Is Polyline Then

                                            Dim Pline As Polyline = ObjEnt

                                            Dim AVect As Vector3d = Pline.Normal

                                            ' An empty Then branch is used so that only off-axis
                                            ' polylines fall through to the Else.
                                            If AVect.Equals(Vector3d.ZAxis) Then

                                            Else

                                                Pline.UpgradeOpen()

                                                'take note of actual X,Y,Z location
                                                Dim PlineVrtx As New List(Of Vertex3d)
                                                ' World-space vertices are captured before the
                                                ' normal changes, because GetPoint3dAt depends on
                                                ' the current normal and elevation.
                                                For i As Integer = 0 To Pline.NumberOfVertices - 1
                                                    PlineVrtx.Add(New Vertex3d(Pline.GetPoint3dAt(i), Pline.GetBulgeAt(i))) 'temp vertex store actual x,y,z
                                                Next

                                                'change the pline normal to Z-axis to get the proper OCS coords
                                                Pline.Normal = Vector3d.ZAxis

                                                For j As Integer = 0 To Pline.NumberOfVertices - 1
                                                    ' Each saved world point is written back as 2D X,Y
                                                    ' under the new Z normal; the Z values survive only
                                                    ' in PlineVrtx.
                                                    Pline.SetPointAt(j, To2D(PlineVrtx(j).Point))
                                                    Pline.SetBulgeAt(j, PlineVrtx(j).Bulge)
                                                Next

                                                ' When IsFlat accepts the saved vertices, the
                                                ' polyline is kept and only given an elevation taken
                                                ' from the first vertex's Z through RoundTo; Points
                                                ' stays empty, so no replacement follows.
                                                If (IsFlat(Vertex3dList.Points(PlineVrtx), 2)) Then

                                                    Pline.Elevation = RoundTo(PlineVrtx(0).Point.Z, 2)

                                                Else

                                                    'Trouble maintaining actual x,y,z when leaving with the same Z-axis, changing to Set elevation, and adding a bulge.
                                                    'AutoCAD wants to add extra precision to the X-Y coords causing a slight GIS offset on concave arcs.
                                                    'That is why the ObjEnt coords stayed the same when the arc shape is far away from the other shapes
                                                    If Pline.HasBulges Then
                                                        ' With bulges, the already reset polyline is sampled
                                                        ' into points by SupExtCurve.Points. Without bulges,
                                                        ' the saved world vertices are used directly.
                                                        Points = SupExtCurve.Points(Pline, New PointParms(-1))
                                                    Else
                                                        Points = Vertex3dList.Points(PlineVrtx)
                                                    End If

                                                    'temp store the closed status 
                                                    IsClosed = Pline.Closed

                                                End If

                                                ObjCnt1 += 1

                                            End If

                                        Else

                                            If TypeOf ObjEnt Is Polyline2d Then

                                                Dim Pline2d As Polyline2d = ObjEnt

                                                Dim AVect As Vector3d = Pline2d.Normal

                                                ' No UpgradeOpen here: the old-style polyline is
                                                ' only read, because it is always rebuilt from
                                                ' Points once its normal is off Z.
                                                If Not AVect.Equals(Vector3d.ZAxis) Then

                                                    'take note of actual X,Y,Z location
                                                    For Each VetxId As ObjectId In Pline2d
                                                        ' Erased vertex ids are skipped so the Points and
                                                        ' Bulges lists stay the same length and in step with
                                                        ' each other.
                                                        If Not VetxId.IsErased Then
                                                            Dim Vert2d As Vertex2d = VetxId.GetObject(OpenMode.ForRead)
                                                            Bulges.Add(Vert2d.Bulge)
                                                            ' VertexPosition gives each vertex's position from
                                                            ' the owning polyline; it is paired with the bulge
                                                            ' read just above.
                                                            Points.Add(Pline2d.VertexPosition(Vert2d))
                                                        End If
                                                    Next

                                                    'temp store the closed status 
                                                    IsClosed = Pline2d.Closed

                                                    ObjCnt1 += 1

                                                End If

                                            Else

                                                If TypeOf ObjEnt Is Solid Then

                                                    Dim ASolid As Solid = ObjEnt

                                                    Dim AVect As Vector3d = ASolid.Normal

                                                    If Not AVect.Equals(Vector3d.ZAxis) Then

                                                        ASolid.UpgradeOpen()

                                                        If IsInverted(ASolid.Normal) Then
                                                            ' A Solid has exactly four corners, indices 0 to 3.
                                                            ' They are saved before the flip and restored
                                                            ' afterwards so the shape keeps its world placement.
                                                            Dim Pnts As New List(Of Point3d)
                                                            For i As Integer = 0 To 3
                                                                Pnts.Add(ASolid.GetPointAt(i))
                                                            Next

                                                            ASolid.Normal = Vector3d.ZAxis
                                                            For i As Integer = 0 To 3
                                                                ASolid.SetPointAt(i, Pnts(i))
                                                            Next
                                                        End If

                                                        ObjCnt1 += 1

                                                    End If

                                                Else

                                                    If TypeOf ObjEnt Is DBText Then

                                                        Dim AText As DBText = ObjEnt

                                                        Dim AVect As Vector3d = AText.Normal

                                                        If Not AVect.Equals(Vector3d.ZAxis) Then

                                                            AText.UpgradeOpen()

                                                            If IsInverted(AText.Normal) Then
                                                                ' Both the position and the alignment point are
                                                                ' restored, because justified text is placed by its
                                                                ' alignment point and other text by its position.
                                                                Dim AInsPnt As Point3d = AText.Position
                                                                Dim AnlnPnt As Point3d = AText.AlignmentPoint
                                                                AText.Normal = Vector3d.ZAxis
                                                                AText.Position = AInsPnt
                                                                AText.AlignmentPoint = AnlnPnt
                                                            End If

                                                            ObjCnt1 += 1

                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    End If

                    'Create the new object
                    If Points.Count > 0 Then

                        ' The replacement goes into the same block table record that owns the old
                        ' object, whether model space, paper space or a block definition.
                        Dim CurBtr As BlockTableRecord = ObjEnt.BlockId.GetObject(OpenMode.ForWrite)

                        If (IsFlat(Points, 2)) Then

                            ' Before the lightweight polyline is built, the points are flattened
                            ' to the first point's Z passed through RoundTo.
                            SupExtMesh.Flatten(Points, RoundTo(Points(0).Z, 2))
                            ' Bulges is filled only on the Polyline2d path; arcs, circles, lines
                            ' and lightweight polylines pass an empty list.
                            Dim NewPline As Polyline = SupExtBlockRec.AddLwPolyline(CurBtr, Points, Bulges)
                            NewPline.Closed = IsClosed
                            NewPline.Layer = ObjEnt.Layer
                            ' SwapIdWith gives the new polyline the old ObjectId, and the two True
                            ' arguments also swap extended data and extension dictionaries.
                            ' References to the old id therefore now point at the replacement.
                            NewPline.SwapIdWith(ObjEnt.ObjectId, True, True)

                        Else

                            ' A SimplePoly 3D polyline keeps each point's own Z; bulges cannot be
                            ' carried, which is why curved shapes were tessellated into Points.
                            Dim Pline3d As New Polyline3d(Poly3dType.SimplePoly, SupExtPoint3d.ToCollection(Points), IsClosed)
                            ' Layer, colour, linetype and other common properties are copied from
                            ' the old entity; the flat path copies only the layer.
                            Pline3d.SetPropertiesFrom(ObjEnt)
                            CurBtr.AppendEntity(Pline3d)
                            ' The new entity must be registered with the transaction after it is
                            ' appended, or it would not be committed or disposed with the others.
                            Tx.AddNewlyCreatedDBObject(Pline3d, True)
                            Pline3d.SwapIdWith(ObjEnt.ObjectId, True, True)
                            ' ObjCnt2 counts only this 3D branch; flat replacements are counted
                            ' only in ObjCnt1.
                            ObjCnt2 += 1

                        End If

                        ObjEnt.UpgradeOpen()
                        ' The old object is erased after the id swap, so the drawing keeps one
                        ' entity per original object.
                        ObjEnt.Erase()

                    End If

                Next

                ' A single commit applies every reset, replacement and erase together. Leaving the
                ' Using block without it would roll all of them back.
                Tx.Commit()

            End Using

            ' The summary shows both counters. ObjCnt1 includes objects fixed in place, such as
            ' block references, as well as replaced ones.
            Call EchoString(ActEdt, "DS> Total of (" & ObjCnt1 & ") Objects Processed, (" & ObjCnt2 & ") Objects Converted to 3dPolylines.", True)

        End If

    End Sub


End Module
