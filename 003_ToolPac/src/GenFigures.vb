Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Reads and writes the vertex list of a figure: a line, arc, polyline of any kind or spline.
''' </summary>
Public Module GenFigures

    ''' <summary>
    ''' The vertices in order as world points, each with the bulge of the segment it starts. A
    ''' spline gives its fit points, or its control points when it has none. A closed figure does
    ''' not repeat its first vertex. Other entities give an empty list.
    ''' </summary>
    Public Function GetData(ByVal FigEnt As Entity) As List(Of Vertex3d)
        Dim VtxLst As New List(Of Vertex3d)
        Select Case True
            Case TypeOf FigEnt Is Line
                Dim FigLin As Line = DirectCast(FigEnt, Line)
                VtxLst.Add(New Vertex3d(FigLin.StartPoint))
                VtxLst.Add(New Vertex3d(FigLin.EndPoint))
            Case TypeOf FigEnt Is Arc
                ' An arc runs counterclockwise about its normal (taken as +Z), so its bulge is positive.
                Dim FigArc As Arc = DirectCast(FigEnt, Arc)
                VtxLst.Add(New Vertex3d(FigArc.StartPoint, Math.Tan(FigArc.TotalAngle / 4)))
                VtxLst.Add(New Vertex3d(FigArc.EndPoint))
            Case TypeOf FigEnt Is Polyline
                Dim FigPln As Polyline = DirectCast(FigEnt, Polyline)
                For Idx As Integer = 0 To FigPln.NumberOfVertices - 1
                    VtxLst.Add(New Vertex3d(FigPln.GetPoint3dAt(Idx), FigPln.GetBulgeAt(Idx)))
                Next
            Case TypeOf FigEnt Is Polyline2d, TypeOf FigEnt Is Polyline3d
                For Each VtxOid As ObjectId In DirectCast(FigEnt, IEnumerable)
                    If VtxOid.IsErased Then Continue For
                    Dim VtxObj As DBObject = VtxOid.GetObject(OpenMode.ForRead)
                    If TypeOf VtxObj Is Vertex2d Then
                        VtxLst.Add(New Vertex3d(DirectCast(VtxObj, Vertex2d).Position, DirectCast(VtxObj, Vertex2d).Bulge))
                    Else
                        VtxLst.Add(New Vertex3d(DirectCast(VtxObj, PolylineVertex3d).Position))
                    End If
                Next
            Case TypeOf FigEnt Is Spline
                Dim FigSpl As Spline = DirectCast(FigEnt, Spline)
                Dim UseFit As Boolean = FigSpl.NumFitPoints > 0
                For Idx As Integer = 0 To If(UseFit, FigSpl.NumFitPoints, FigSpl.NumControlPoints) - 1
                    VtxLst.Add(New Vertex3d(If(UseFit, FigSpl.GetFitPointAt(Idx), FigSpl.GetControlPointAt(Idx))))
                Next
        End Select
        Return VtxLst
    End Function

    ''' <summary>
    ''' Writes the vertices back in order. A lightweight polyline takes the points, bulges and
    ''' the first point's Z as elevation; a heavy polyline the points (and bulges when 2D). Both
    ''' add or erase vertices to match the list. A line takes the first and last point, a spline
    ''' as many fit or control points as it has. The entity must be open in a transaction.
    ''' </summary>
    Public Sub SetData(ByVal FigEnt As Entity, ByVal VtxLst As List(Of Vertex3d))
        Select Case True
            Case TypeOf FigEnt Is Line
                DirectCast(FigEnt, Line).StartPoint = VtxLst.First.Point
                DirectCast(FigEnt, Line).EndPoint = VtxLst.Last.Point
            Case TypeOf FigEnt Is Polyline
                Dim FigPln As Polyline = DirectCast(FigEnt, Polyline)
                Do While FigPln.NumberOfVertices > VtxLst.Count
                    FigPln.RemoveVertexAt(FigPln.NumberOfVertices - 1)
                Loop
                For Idx As Integer = 0 To VtxLst.Count - 1
                    Dim VtxPnt As New Point2d(VtxLst(Idx).Point.X, VtxLst(Idx).Point.Y)
                    If Idx < FigPln.NumberOfVertices Then
                        FigPln.SetPointAt(Idx, VtxPnt)
                        FigPln.SetBulgeAt(Idx, VtxLst(Idx).Bulge)
                    Else
                        FigPln.AddVertexAt(Idx, VtxPnt, VtxLst(Idx).Bulge, 0, 0)
                    End If
                Next
                If VtxLst.Count > 0 Then FigPln.Elevation = VtxLst(0).Point.Z
            Case TypeOf FigEnt Is Polyline2d, TypeOf FigEnt Is Polyline3d
                Dim VtxIds As New List(Of ObjectId)
                For Each VtxOid As ObjectId In DirectCast(FigEnt, IEnumerable)
                    If Not VtxOid.IsErased Then VtxIds.Add(VtxOid)
                Next
                Dim FigTrn As Transaction = FigEnt.Database.TransactionManager.TopTransaction
                For Idx As Integer = 0 To Math.Max(VtxIds.Count, VtxLst.Count) - 1
                    If Idx >= VtxLst.Count Then
                        VtxIds(Idx).GetObject(OpenMode.ForWrite).Erase()
                    ElseIf TypeOf FigEnt Is Polyline2d Then
                        Dim Vtx2d As Vertex2d
                        If Idx < VtxIds.Count Then
                            Vtx2d = DirectCast(VtxIds(Idx).GetObject(OpenMode.ForWrite), Vertex2d)
                        Else
                            Vtx2d = New Vertex2d
                            DirectCast(FigEnt, Polyline2d).AppendVertex(Vtx2d)
                            FigTrn.AddNewlyCreatedDBObject(Vtx2d, True)
                        End If
                        Vtx2d.Position = VtxLst(Idx).Point
                        Vtx2d.Bulge = VtxLst(Idx).Bulge
                    Else
                        Dim Vtx3d As PolylineVertex3d
                        If Idx < VtxIds.Count Then
                            Vtx3d = DirectCast(VtxIds(Idx).GetObject(OpenMode.ForWrite), PolylineVertex3d)
                        Else
                            Vtx3d = New PolylineVertex3d
                            DirectCast(FigEnt, Polyline3d).AppendVertex(Vtx3d)
                            FigTrn.AddNewlyCreatedDBObject(Vtx3d, True)
                        End If
                        Vtx3d.Position = VtxLst(Idx).Point
                    End If
                Next
            Case TypeOf FigEnt Is Spline
                Dim FigSpl As Spline = DirectCast(FigEnt, Spline)
                Dim UseFit As Boolean = FigSpl.NumFitPoints > 0
                For Idx As Integer = 0 To Math.Min(VtxLst.Count, If(UseFit, FigSpl.NumFitPoints, FigSpl.NumControlPoints)) - 1
                    If UseFit Then FigSpl.SetFitPointAt(Idx, VtxLst(Idx).Point) Else FigSpl.SetControlPointAt(Idx, VtxLst(Idx).Point)
                Next
        End Select
    End Sub

End Module
