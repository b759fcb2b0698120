Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>Solid commands: the convex hull of objects in plan, and profiles extruded along a path.</summary>
Public Module SolCmdUtils

    ''' <summary>
    ''' Draws the convex hull in plan of the selected objects (their vertices, arcs followed; other
    ''' objects, solids among them, by the corners of their extents) as a closed polyline at the
    ''' lowest elevation, in the current space.
    ''' </summary>
    Public Sub ConvexHull()
        SetCommandHelp(ActEdt, "")
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection()
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim PntLst As New List(Of Point3d)
            For Each Oid As ObjectId In SelRes.Value.GetObjectIds
                Dim SelEnt As Entity = DirectCast(Trn.GetObject(Oid, OpenMode.ForRead), Entity)
                Dim EntPts As List(Of Point3d) = SelEnt.Points(New PointParms(-1))
                If EntPts.Count = 0 Then
                    Dim EntExt As Extents3d = SelEnt.GeometricExtents
                    EntPts.AddRange({EntExt.MinPoint, New Point3d(EntExt.MaxPoint.X, EntExt.MinPoint.Y, EntExt.MinPoint.Z), EntExt.MaxPoint, New Point3d(EntExt.MinPoint.X, EntExt.MaxPoint.Y, EntExt.MinPoint.Z)})
                End If
                PntLst.AddRange(EntPts)
            Next
            ' Monotone chain: the points sorted by X then Y give the lower chain, then in reverse the
            ' upper one; a point is dropped while the last two do not turn left to the next.
            Dim SrtPts As List(Of Point3d) = PntLst.OrderBy(Function(Pnt) Pnt.X).ThenBy(Function(Pnt) Pnt.Y).ToList
            Dim HulPts As New List(Of Point3d)
            For PasIdx As Integer = 0 To 1
                Dim BasCnt As Integer = HulPts.Count
                For Each Pnt As Point3d In If(PasIdx = 0, SrtPts, Enumerable.Reverse(SrtPts))
                    Do While HulPts.Count >= BasCnt + 2 AndAlso HulPts(HulPts.Count - 2).GetVectorTo(HulPts.Last).CrossProduct(HulPts.Last.GetVectorTo(Pnt)).Z <= 0.000000001
                        HulPts.RemoveAt(HulPts.Count - 1)
                    Loop
                    HulPts.Add(Pnt)
                Next
                HulPts.RemoveAt(HulPts.Count - 1)
            Next
            If HulPts.Count < 3 Then
                EchoString(ActEdt, "DS> Objects Have No Area in Plan !!!", True)
                Exit Sub
            End If
            Dim HulPln As New Polyline(HulPts.Count) With {.Closed = True, .Elevation = PntLst.Min(Function(Pnt) Pnt.Z)}
            For Idx As Integer = 0 To HulPts.Count - 1
                HulPln.AddVertexAt(Idx, New Point2d(HulPts(Idx).X, HulPts(Idx).Y), 0, 0, 0)
            Next
            ActSpc().AppendEntity(HulPln)
            Trn.AddNewlyCreatedDBObject(HulPln, True)
            Trn.Commit()
            EchoString(ActEdt, "DS> Convex Hull of " & CStr(PntLst.Count) & " Points: " & CStr(HulPts.Count) & " Vertices, Area " & Format(HulPln.Area, "0.000"), True)
        End Using
    End Sub

    ''' <summary>
    ''' Extrudes each selected closed profile (a closed curve or a region) along a path the user
    ''' picks into a new solid with the profile's properties. Profiles that do not close are skipped.
    ''' </summary>
    Public Sub ExtrudePath()
        SetCommandHelp(ActEdt, "")
        ActEdt.WriteMessage(vbCrLf & "DS> Select Closed Profiles to Extrude ...")
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "CIRCLE,ELLIPSE,LWPOLYLINE,POLYLINE,SPLINE,REGION")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PthOpt As New PromptEntityOptions(vbCrLf & "DS> Select Extrusion Path:")
        PthOpt.SetRejectMessage(vbCrLf & "DS> Select Only Curves !!!")
        PthOpt.AddAllowedClass(GetType(Curve), False)
        Dim PthRes As PromptEntityResult = ActEdt.GetEntity(PthOpt)
        If PthRes.Status <> PromptStatus.OK Then Exit Sub
        Dim SolCnt As Integer = 0
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim PthCrv As Curve = DirectCast(Trn.GetObject(PthRes.ObjectId, OpenMode.ForRead), Curve)
            Dim SpcRec As BlockTableRecord = ActSpc()
            For Each Oid As ObjectId In SelRes.Value.GetObjectIds
                If Oid = PthRes.ObjectId Then Continue For
                Dim PrfEnt As Entity = DirectCast(Trn.GetObject(Oid, OpenMode.ForRead), Entity)
                Dim PrfReg As Autodesk.AutoCAD.DatabaseServices.Region = TryCast(PrfEnt, Autodesk.AutoCAD.DatabaseServices.Region)
                If PrfReg Is Nothing Then
                    Try
                        PrfReg = DirectCast(Autodesk.AutoCAD.DatabaseServices.Region.CreateFromCurves(New DBObjectCollection From {PrfEnt})(0), Autodesk.AutoCAD.DatabaseServices.Region)
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Continue For
                    End Try
                End If
                Dim NewSol As New Solid3d
                NewSol.ExtrudeAlongPath(PrfReg, PthCrv, 0)
                NewSol.SetPropertiesFrom(PrfEnt)
                SpcRec.AppendEntity(NewSol)
                Trn.AddNewlyCreatedDBObject(NewSol, True)
                SolCnt += 1
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> Extruded " & CStr(SolCnt) & " Solid(s) Along the Path", True)
    End Sub

End Module
