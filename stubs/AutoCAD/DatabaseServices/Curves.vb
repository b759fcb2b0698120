' The CAD host stand-in: curve segments and their maths, and the curve entities (Line, Arc, Circle, Ellipse, Spline, Ray, Xline, DBPoint, polylines).
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ' A line (optionally infinite past either end) or an arc counterclockwise about Normal from angle A0 to A1.
    Friend NotInheritable Class CurveSeg
        Friend IsArc As Boolean
        Friend P0 As Point3d
        Friend P1 As Point3d
        Friend Inf0 As Boolean
        Friend Inf1 As Boolean
        Friend Center As Point3d
        Friend Radius As Double
        Friend Normal As Vector3d
        Friend XDir As Vector3d
        Friend YDir As Vector3d
        Friend A0 As Double
        Friend A1 As Double

        Friend Shared Function Line(p0 As Point3d, p1 As Point3d) As CurveSeg
            Return New CurveSeg With {.P0 = p0, .P1 = p1}
        End Function

        Friend Shared Function Arc(center As Point3d, normal As Vector3d, radius As Double, a0 As Double, a1 As Double) As CurveSeg
            Dim s As New CurveSeg With {.IsArc = True, .Center = center, .Radius = radius}
            s.SetFrame(normal)
            s.A0 = a0
            s.A1 = a1
            While s.A1 < s.A0 : s.A1 += 2 * Math.PI : End While
            s.P0 = s.PointAtAngle(s.A0)
            s.P1 = s.PointAtAngle(s.A1)
            Return s
        End Function

        ' Arc from p0 to p1 about center, counterclockwise about normal.
        Friend Shared Function ArcThrough(center As Point3d, normal As Vector3d, p0 As Point3d, p1 As Point3d, fullIfSame As Boolean) As CurveSeg
            Dim s As New CurveSeg With {.IsArc = True, .Center = center, .Radius = center.DistanceTo(p0)}
            s.SetFrame(normal)
            s.A0 = s.AngleOf(p0)
            s.A1 = s.AngleOf(p1)
            While s.A1 < s.A0 : s.A1 += 2 * Math.PI : End While
            If fullIfSame AndAlso s.A1 - s.A0 < 0.000000000001 Then s.A1 = s.A0 + 2 * Math.PI
            s.P0 = p0
            s.P1 = p1
            Return s
        End Function

        ' The arc of a polyline segment with the given bulge (tan of a quarter of the included angle; > 0 counterclockwise about normal).
        Friend Shared Function FromBulge(p0 As Point3d, p1 As Point3d, bulge As Double, normal As Vector3d) As CurveSeg
            Dim c = p0.DistanceTo(p1)
            If Math.Abs(bulge) < 0.000000000001 OrElse c < 0.000000000001 Then Return Line(p0, p1)
            Dim n = normal.GetNormal()
            Dim dirv = p0.GetVectorTo(p1) / c
            Dim left = n.CrossProduct(dirv).GetNormal()
            Dim sag = bulge * c / 2
            Dim off = ((c / 2) * (c / 2) - sag * sag) / (2 * sag)
            Dim ctr = p0.Add(p0.GetVectorTo(p1) / 2).Add(left * off)
            Return ArcThrough(ctr, If(bulge > 0, n, -n), p0, p1, False)
        End Function

        Private Sub SetFrame(n As Vector3d)
            Normal = n.GetNormal()
            XDir = Normal.GetPerpendicularVector().GetNormal()
            YDir = Normal.CrossProduct(XDir).GetNormal()
        End Sub

        Friend Function PointAtAngle(a As Double) As Point3d
            Return Center.Add(XDir * (Radius * Math.Cos(a))).Add(YDir * (Radius * Math.Sin(a)))
        End Function

        ' Angle of a point about the centre in [0, 2pi).
        Friend Function AngleOf(p As Point3d) As Double
            Dim v = Center.GetVectorTo(p)
            Dim a = Math.Atan2(v.DotProduct(YDir), v.DotProduct(XDir))
            If a < 0 Then a += 2 * Math.PI
            Return a
        End Function

        Friend ReadOnly Property Length As Double
            Get
                If IsArc Then Return Radius * (A1 - A0)
                Return P0.DistanceTo(P1)
            End Get
        End Property

        Friend Function PointAt(f As Double) As Point3d
            If IsArc Then Return PointAtAngle(A0 + f * (A1 - A0))
            Return P0.Add(P0.GetVectorTo(P1) * f)
        End Function

        ' Unit tangent in the direction of travel.
        Friend Function TangentAt(f As Double) As Vector3d
            If IsArc Then
                Dim a = A0 + f * (A1 - A0)
                Return (YDir * Math.Cos(a) - XDir * Math.Sin(a)).GetNormal()
            End If
            Dim v = P0.GetVectorTo(P1)
            Return If(v.Length > 0, v.GetNormal(), Vector3d.XAxis)
        End Function

        ' Fraction of the angle a relative to the arc (a taken in [A0, A0 + 2pi)).
        Friend Function FractionOfAngle(a As Double) As Double
            While a < A0 : a += 2 * Math.PI : End While
            While a >= A0 + 2 * Math.PI : a -= 2 * Math.PI : End While
            Return If(A1 > A0, (a - A0) / (A1 - A0), 0.0)
        End Function

        ' Whether a point known to be on the circle lies on the arc.
        Friend Function OnArc(p As Point3d, tol As Double) As Boolean
            Dim a = AngleOf(p)
            Dim f = FractionOfAngle(a)
            If f <= 1 Then Return True
            Return p.DistanceTo(P0) <= tol OrElse p.DistanceTo(P1) <= tol
        End Function

        ' Fraction of the closest point; ext0/ext1 let a line run on past its ends (and an arc round its whole circle).
        Friend Function ClosestFraction(p As Point3d, ext0 As Boolean, ext1 As Boolean) As Double
            If IsArc Then
                Dim v = Center.GetVectorTo(p)
                Dim inPlane = v - Normal * v.DotProduct(Normal)
                If inPlane.Length < 0.000000000001 Then Return 0
                Dim f = FractionOfAngle(Math.Atan2(inPlane.DotProduct(YDir), inPlane.DotProduct(XDir)))
                If f <= 1 OrElse ext0 OrElse ext1 Then Return f
                Return If(p.DistanceTo(P0) <= p.DistanceTo(P1), 0.0, 1.0)
            End If
            Dim d = P0.GetVectorTo(P1)
            Dim l2 = d.DotProduct(d)
            If l2 < 1.0E-24 Then Return 0
            Dim t = P0.GetVectorTo(p).DotProduct(d) / l2
            If t < 0 AndAlso Not (ext0 OrElse Inf0) Then t = 0
            If t > 1 AndAlso Not (ext1 OrElse Inf1) Then t = 1
            Return t
        End Function

        Friend Function Extents() As Extents3d
            Dim e As New Extents3d()
            e.AddPoint(P0)
            e.AddPoint(P1)
            If IsArc Then
                For axis = 0 To 2
                    Dim ux = Comp(XDir, axis), uy = Comp(YDir, axis)
                    If Math.Abs(ux) + Math.Abs(uy) < 0.000000000001 Then Continue For
                    Dim a = Math.Atan2(uy, ux)
                    For Each cand In {a, a + Math.PI}
                        If FractionOfAngle(cand) <= 1 Then e.AddPoint(PointAtAngle(cand))
                    Next
                Next
            End If
            Return e
        End Function

        Private Shared Function Comp(v As Vector3d, i As Integer) As Double
            Return If(i = 0, v.X, If(i = 1, v.Y, v.Z))
        End Function

        Friend Function Transformed(m As Matrix3d) As CurveSeg
            If Not IsArc Then
                Return New CurveSeg With {.P0 = P0.TransformBy(m), .P1 = P1.TransformBy(m), .Inf0 = Inf0, .Inf1 = Inf1}
            End If
            Dim c = Center.TransformBy(m)
            Dim x = XDir.TransformBy(m), y = YDir.TransformBy(m)
            Dim n = x.CrossProduct(y).GetNormal()
            Dim full = A1 - A0 >= 2 * Math.PI - 0.000000000001
            Dim s = ArcThrough(c, n, P0.TransformBy(m), P1.TransformBy(m), full)
            Return s
        End Function

        Friend Function Reversed() As CurveSeg
            If Not IsArc Then Return New CurveSeg With {.P0 = P1, .P1 = P0, .Inf0 = Inf1, .Inf1 = Inf0}
            Return ArcThrough(Center, -Normal, P1, P0, A1 - A0 >= 2 * Math.PI - 0.000000000001)
        End Function

        ' The part from fraction f0 to f1.
        Friend Function SubSeg(f0 As Double, f1 As Double) As CurveSeg
            If Not IsArc Then Return Line(PointAt(f0), PointAt(f1))
            Return Arc(Center, Normal, Radius, A0 + f0 * (A1 - A0), A0 + f1 * (A1 - A0))
        End Function

        ' Bulge of this segment seen about the given normal.
        Friend Function BulgeAbout(n As Vector3d) As Double
            If Not IsArc Then Return 0
            Dim b = Math.Tan((A1 - A0) / 4)
            Return If(Normal.DotProduct(n) >= 0, b, -b)
        End Function
    End Class

    Friend Module Geo
        Friend Const Tol As Double = 0.00000001

        ' Line segments joining the points in order (and the last back to the first when closed), leaving out zero-length ones.
        Friend Function LineSegs(pts As IList(Of Point3d), Optional closed As Boolean = False) As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            For i As Integer = 0 To If(closed, pts.Count - 1, pts.Count - 2)
                Dim a As Point3d = pts(i), b As Point3d = pts((i + 1) Mod pts.Count)
                If a.DistanceTo(b) > 0 Then segs.Add(CurveSeg.Line(a, b))
            Next
            Return segs
        End Function

        Friend Function OnCurveTol(p As Point3d) As Double
            Return 0.000001 * Math.Max(1.0, Math.Max(Math.Abs(p.X), Math.Max(Math.Abs(p.Y), Math.Abs(p.Z))))
        End Function

        Friend Function OcsX(n As Vector3d) As Vector3d
            Return n.GetNormal().GetPerpendicularVector().GetNormal()
        End Function

        Friend Function OcsY(n As Vector3d) As Vector3d
            Return n.GetNormal().CrossProduct(OcsX(n)).GetNormal()
        End Function

        ' World point of OCS coordinates (x, y) at an elevation.
        Friend Function FromOcs(x As Double, y As Double, elevation As Double, n As Vector3d) As Point3d
            Return Point3d.Origin.Add(n.GetNormal() * elevation).Add(OcsX(n) * x).Add(OcsY(n) * y)
        End Function

        Friend Function ToOcs(p As Point3d, n As Vector3d) As Point3d
            Dim v = Point3d.Origin.GetVectorTo(p)
            Return New Point3d(v.DotProduct(OcsX(n)), v.DotProduct(OcsY(n)), v.DotProduct(n.GetNormal()))
        End Function

        ' Normal of the plane holding all segments; False when they don't lie in one plane.
        Friend Function PlaneOf(segs As List(Of CurveSeg), ByRef normal As Vector3d) As Boolean
            normal = Vector3d.ZAxis
            If segs.Count = 0 Then Return True
            Dim found = False
            For Each s In segs
                If s.IsArc Then normal = s.Normal : found = True : Exit For
            Next
            Dim pts As New List(Of Point3d)
            For Each s In segs
                pts.Add(s.P0) : pts.Add(s.P1)
            Next
            If Not found Then
                Dim o = pts(0)
                For i = 1 To pts.Count - 1
                    Dim v1 = o.GetVectorTo(pts(i))
                    If v1.Length < Tol Then Continue For
                    For j = i + 1 To pts.Count - 1
                        Dim c = v1.CrossProduct(o.GetVectorTo(pts(j)))
                        If c.Length > 0.000001 * v1.Length * Math.Max(1.0, o.GetVectorTo(pts(j)).Length) Then
                            normal = c.GetNormal() : found = True : Exit For
                        End If
                    Next
                    If found Then Exit For
                Next
                If Not found Then Return True
                If normal.DotProduct(Vector3d.ZAxis) < -0.000000001 Then normal = -normal
            End If
            Dim n = normal
            For Each p In pts
                If Math.Abs(pts(0).GetVectorTo(p).DotProduct(n)) > OnCurveTol(p) Then Return False
            Next
            For Each s In segs
                If s.IsArc AndAlso Not s.Normal.IsParallelTo(n) Then Return False
            Next
            Return True
        End Function

        ' Area enclosed by the segments closed from the last end back to the first start.
        Friend Function AreaOf(segs As List(Of CurveSeg)) As Double
            If segs.Count = 0 Then Return 0
            Dim o = segs(0).P0
            Dim acc As New Vector3d(0, 0, 0)
            For Each s In segs
                Dim a = o.GetVectorTo(s.P0), b = o.GetVectorTo(s.P1)
                If s.IsArc Then
                    Dim c = o.GetVectorTo(s.Center)
                    acc = acc + c.CrossProduct(b - a) + s.Normal * (s.Radius * s.Radius * (s.A1 - s.A0))
                Else
                    acc = acc + a.CrossProduct(b)
                End If
            Next
            acc = acc + o.GetVectorTo(segs(segs.Count - 1).P1).CrossProduct(New Vector3d(0, 0, 0))
            Return acc.Length / 2
        End Function

        ' Segments of a curve between two parameters; on a closed curve p1 may pass the end and wrap round.
        Friend Function SegmentsBetween(c As Curve, p0 As Double, p1 As Double) As List(Of CurveSeg)
            Dim result As New List(Of CurveSeg)
            Dim sp = c.StartParam, ep = c.EndParam
            If p1 > ep + 0.000000001 AndAlso c.Closed Then
                result.AddRange(SegmentsBetween(c, p0, ep))
                result.AddRange(SegmentsBetween(c, sp, p1 - (ep - sp)))
                Return result
            End If
            Dim segs = c.GetSegments()
            Dim i0 As Integer, f0 As Double, i1 As Integer, f1 As Double
            c.SegOf(p0, i0, f0)
            c.SegOf(p1, i1, f1)
            If i1 > i0 AndAlso f1 < 0.000000001 Then i1 -= 1 : f1 = 1
            For i = i0 To i1
                Dim a = If(i = i0, f0, 0.0), b = If(i = i1, f1, 1.0)
                If b - a > 0.000000001 OrElse (i0 = i1) Then
                    Dim s = segs(i).SubSeg(a, b)
                    If s.Length > Tol Then result.Add(s)
                End If
            Next
            Return result
        End Function

        ' A Polyline of the segments when they lie in one plane, else a Polyline3d through their points.
        Friend Function PolylineFrom(segs As List(Of CurveSeg), template As Entity) As Curve
            Dim n As Vector3d
            If PlaneOf(segs, n) Then
                Dim pl As New Polyline()
                pl._normal = n
                If segs.Count > 0 Then pl._elevation = ToOcs(segs(0).P0, n).Z
                Dim closedLoop = segs.Count > 1 AndAlso segs(0).P0.DistanceTo(segs(segs.Count - 1).P1) <= Tol
                For i = 0 To segs.Count - 1
                    Dim q = ToOcs(segs(i).P0, n)
                    pl._verts.Add(New PolyVertex With {.X = q.X, .Y = q.Y, .Bulge = segs(i).BulgeAbout(n)})
                Next
                If closedLoop Then
                    pl._closed = True
                ElseIf segs.Count > 0 Then
                    Dim q = ToOcs(segs(segs.Count - 1).P1, n)
                    pl._verts.Add(New PolyVertex With {.X = q.X, .Y = q.Y})
                End If
                Return pl
            End If
            Dim pts As New List(Of Point3d)
            For Each s In segs
                If s.IsArc Then
                    For k = 0 To 15
                        pts.Add(s.PointAt(k / 16.0))
                    Next
                Else
                    pts.Add(s.P0)
                End If
            Next
            If segs.Count > 0 Then pts.Add(segs(segs.Count - 1).P1)
            Dim p3 As New Polyline3d()
            For Each p In pts
                p3._pending.Add(New PolylineVertex3d With {._position = p})
            Next
            Return p3
        End Function

        ' Projection of a segment onto a plane along a direction.
        Friend Function Project(s As CurveSeg, origin As Point3d, normal As Vector3d, dirv As Vector3d) As List(Of CurveSeg)
            Dim pl As New Plane(origin, normal)
            Dim out As New List(Of CurveSeg)
            If Not s.IsArc Then
                out.Add(New CurveSeg With {.P0 = pl.ProjectPoint(s.P0, dirv), .P1 = pl.ProjectPoint(s.P1, dirv), .Inf0 = s.Inf0, .Inf1 = s.Inf1})
            ElseIf s.Normal.IsParallelTo(pl.Normal) AndAlso s.Normal.IsParallelTo(dirv) Then
                out.Add(CurveSeg.ArcThrough(pl.ProjectPoint(s.Center, dirv), s.Normal, pl.ProjectPoint(s.P0, dirv), pl.ProjectPoint(s.P1, dirv), s.A1 - s.A0 >= 2 * Math.PI - 0.000000000001))
            Else
                For k = 0 To 31
                    out.Add(CurveSeg.Line(pl.ProjectPoint(s.PointAt(k / 32.0), dirv), pl.ProjectPoint(s.PointAt((k + 1) / 32.0), dirv)))
                Next
            End If
            Return out
        End Function

        ' Intersection points of two entities; mode 0 on both, 1 extend this, 2 extend the other, 3 extend both.
        Friend Function IntersectEntities(a As Entity, b As Entity, mode As Integer, projection As Plane) As List(Of Point3d)
            Dim sa = a.GetSegments(), sb = b.GetSegments()
            Dim result As New List(Of Point3d)
            Dim extA = (mode = 1 OrElse mode = 3), extB = (mode = 2 OrElse mode = 3)
            If projection IsNot Nothing Then
                Dim n = projection.Normal, o = projection.PointOnPlane
                For Each s1 In sa
                    Dim p1 = Project(s1, o, n, n)
                    For Each s2 In sb
                        For Each q2 In Project(s2, o, n, n)
                            For Each q1 In p1
                                For Each pt In Intersect(q1, q2, extA, extB)
                                    ' Back onto this entity: projection along the normal keeps a line's fractions.
                                    If p1.Count = 1 Then
                                        AddUnique(result, s1.PointAt(q1.ClosestFraction(pt, True, True)))
                                    Else
                                        AddUnique(result, s1.PointAt(s1.ClosestFraction(pt, True, True)))
                                    End If
                                Next
                            Next
                        Next
                    Next
                Next
                Return result
            End If
            For Each s1 In sa
                For Each s2 In sb
                    For Each pt In Intersect(s1, s2, extA AndAlso sa.Count = 1, extB AndAlso sb.Count = 1)
                        AddUnique(result, pt)
                    Next
                Next
            Next
            Return result
        End Function

        Private Sub AddUnique(list As List(Of Point3d), p As Point3d)
            For Each q In list
                If q.DistanceTo(p) <= OnCurveTol(p) Then Return
            Next
            list.Add(p)
        End Sub

        Friend Function Intersect(a As CurveSeg, b As CurveSeg, extA As Boolean, extB As Boolean) As List(Of Point3d)
            If Not a.IsArc AndAlso Not b.IsArc Then Return LineLine(a, b, extA, extB)
            If Not a.IsArc Then Return LineArc(a, b, extA, extB)
            If Not b.IsArc Then Return LineArc(b, a, extB, extA)
            Return ArcArc(a, b, extA, extB)
        End Function

        Private Function InLine(s As CurveSeg, t As Double, ext As Boolean) As Boolean
            Dim l = s.Length
            Dim e = If(l > 0, OnCurveTol(s.P0) / l, 0.0)
            If t < -e AndAlso Not (ext OrElse s.Inf0) Then Return False
            If t > 1 + e AndAlso Not (ext OrElse s.Inf1) Then Return False
            Return True
        End Function

        Private Function LineLine(a As CurveSeg, b As CurveSeg, extA As Boolean, extB As Boolean) As List(Of Point3d)
            Dim r As New List(Of Point3d)
            Dim d1 = a.P0.GetVectorTo(a.P1), d2 = b.P0.GetVectorTo(b.P1), w0 = b.P0.GetVectorTo(a.P0)
            Dim aa = d1.DotProduct(d1), bb = d1.DotProduct(d2), cc = d2.DotProduct(d2), dd = d1.DotProduct(w0), ee = d2.DotProduct(w0)
            Dim den = aa * cc - bb * bb
            If aa < 1.0E-24 OrElse cc < 1.0E-24 OrElse den <= 0.000000000001 * aa * cc Then
                ' Parallel: collinear segments that only touch at an end meet there.
                For Each p In {a.P0, a.P1}
                    For Each q In {b.P0, b.P1}
                        If p.DistanceTo(q) <= OnCurveTol(p) Then AddUnique(r, p)
                    Next
                Next
                Return r
            End If
            Dim s = (bb * ee - cc * dd) / den
            Dim t = (aa * ee - bb * dd) / den
            Dim pa = a.P0.Add(d1 * s), pb = b.P0.Add(d2 * t)
            If pa.DistanceTo(pb) > OnCurveTol(pa) Then Return r
            If InLine(a, s, extA) AndAlso InLine(b, t, extB) Then r.Add(pa)
            Return r
        End Function

        Private Function LineArc(l As CurveSeg, c As CurveSeg, extL As Boolean, extC As Boolean) As List(Of Point3d)
            Dim r As New List(Of Point3d)
            Dim d = l.P0.GetVectorTo(l.P1)
            If d.Length < 1.0E-12 Then Return r
            Dim tol = OnCurveTol(c.Center) + c.Radius * 0.000000001
            Dim h0 = c.Center.GetVectorTo(l.P0).DotProduct(c.Normal), hd = d.DotProduct(c.Normal)
            Dim cands As New List(Of Double)
            If Math.Abs(hd) > 0.000000001 * d.Length Then
                Dim s = -h0 / hd
                Dim x = l.P0.Add(d * s)
                If Math.Abs(x.DistanceTo(c.Center) - c.Radius) <= tol Then cands.Add(s)
            Else
                If Math.Abs(h0) > tol Then Return r
                Dim v = c.Center.GetVectorTo(l.P0)
                Dim x0 = v.DotProduct(c.XDir), y0 = v.DotProduct(c.YDir), dx = d.DotProduct(c.XDir), dy = d.DotProduct(c.YDir)
                Dim aa = dx * dx + dy * dy
                Dim sm = -(x0 * dx + y0 * dy) / aa
                Dim fx = x0 + sm * dx, fy = y0 + sm * dy
                Dim dist = Math.Sqrt(fx * fx + fy * fy)
                If dist > c.Radius + tol Then Return r
                If Math.Abs(dist - c.Radius) <= tol Then
                    cands.Add(sm)
                Else
                    Dim half = Math.Sqrt(Math.Max(0, c.Radius * c.Radius - dist * dist)) / Math.Sqrt(aa)
                    cands.Add(sm - half) : cands.Add(sm + half)
                End If
            End If
            For Each s In cands
                Dim p = l.P0.Add(d * s)
                If InLine(l, s, extL) AndAlso (extC OrElse c.OnArc(p, tol)) Then AddUnique(r, p)
            Next
            Return r
        End Function

        Private Function ArcArc(a As CurveSeg, b As CurveSeg, extA As Boolean, extB As Boolean) As List(Of Point3d)
            Dim r As New List(Of Point3d)
            Dim tol = OnCurveTol(a.Center) + Math.Max(a.Radius, b.Radius) * 0.000000001
            If Not a.Normal.IsParallelTo(b.Normal) OrElse Math.Abs(a.Center.GetVectorTo(b.Center).DotProduct(a.Normal)) > tol Then Return r
            Dim v = a.Center.GetVectorTo(b.Center)
            Dim d = v.Length
            If d < tol Then Return r
            If d > a.Radius + b.Radius + tol OrElse d < Math.Abs(a.Radius - b.Radius) - tol Then Return r
            Dim u = v / d
            Dim along = (a.Radius * a.Radius - b.Radius * b.Radius + d * d) / (2 * d)
            Dim h2 = a.Radius * a.Radius - along * along
            Dim h = If(h2 > 0, Math.Sqrt(h2), 0.0)
            Dim pm = a.Center.Add(u * along)
            Dim perp = a.Normal.CrossProduct(u).GetNormal()
            Dim pts As New List(Of Point3d) From {pm.Add(perp * h)}
            If h > tol Then pts.Add(pm.Add(perp * -h))
            For Each p In pts
                If (extA OrElse a.OnArc(p, tol)) AndAlso (extB OrElse b.OnArc(p, tol)) Then AddUnique(r, p)
            Next
            Return r
        End Function

        ' Opens an object for write in the running transaction, if any, so a later Abort restores it.
        Friend Sub Touch(o As DBObject)
            If o Is Nothing OrElse o._db Is Nothing Then Return
            Dim tx = o._db.TransactionManager.TopTransaction
            If tx IsNot Nothing Then tx.Track(o)
        End Sub
    End Module

    Public Class Line
        Inherits Curve
        Friend _start As Point3d
        Friend _end As Point3d
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _thickness As Double

        Friend Sub New()
        End Sub

        Public Sub New(pointer1 As Point3d, pointer2 As Point3d)
            _start = pointer1 : _end = pointer2
        End Sub

        Public Overrides Property StartPoint As Point3d
            Get
                Return _start
            End Get
            Set(value As Point3d)
                _start = value
            End Set
        End Property

        Public Overrides Property EndPoint As Point3d
            Get
                Return _end
            End Get
            Set(value As Point3d)
                _end = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return _normal
            End Get
            Set(value As Vector3d)
                _normal = value.GetNormal()
            End Set
        End Property

        Public Shadows ReadOnly Property Length As Double
            Get
                Return _start.DistanceTo(_end)
            End Get
        End Property

        Public Overrides Property Closed As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Return New List(Of CurveSeg) From {CurveSeg.Line(_start, _end)}
        End Function

        Friend Overrides Function ParamOf(index As Integer, fraction As Double) As Double
            Return fraction * _start.DistanceTo(_end)
        End Function

        Friend Overrides Sub SegOf(param As Double, ByRef index As Integer, ByRef fraction As Double)
            Dim l = _start.DistanceTo(_end)
            index = 0 : fraction = If(l > 0, param / l, 0.0)
        End Sub

        Friend Overrides Function FromSegments(segs As List(Of CurveSeg)) As Curve
            If segs.Count = 1 AndAlso Not segs(0).IsArc Then Return New Line(segs(0).P0, segs(0).P1) With {._normal = _normal}
            Return MyBase.FromSegments(segs)
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _start = _start.TransformBy(transform)
            _end = _end.TransformBy(transform)
            _normal = _normal.TransformBy(transform).GetNormal()
        End Sub

        Friend Overrides Function ListLines() As List(Of String)
            Return New List(Of String) From {"from point, " & _start.ToString(), "to point, " & _end.ToString(), "Length = " & Geo2.Num(Length)}
        End Function
    End Class

    Friend Module Geo2
        Friend Function Num(d As Double) As String
            Return d.ToString("0.0000", Globalization.CultureInfo.InvariantCulture)
        End Function

        Friend Function Norm(a As Double) As Double
            a = a Mod (2 * Math.PI)
            If a < 0 Then a += 2 * Math.PI
            Return a
        End Function

        ' New start and end angles of an arc in the OCS of its new normal after a transform.
        Friend Sub TransformArc(m As Matrix3d, ByRef center As Point3d, ByRef normal As Vector3d, ByRef radius As Double, ByRef sa As Double, ByRef ea As Double)
            Dim seg = CurveSeg.Arc(center, normal, radius, sa, ea)
            Dim full = seg.A1 - seg.A0 >= 2 * Math.PI - 0.000000000001
            Dim t = seg.Transformed(m)
            center = t.Center : normal = t.Normal : radius = radius * m.ScaleFactor
            sa = Norm(t.A0) : ea = If(full, sa + 2 * Math.PI, Norm(t.A1))
        End Sub
    End Module

    Public Class Arc
        Inherits Curve
        Friend _center As Point3d
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _radius As Double
        Friend _startAngle As Double
        Friend _endAngle As Double
        Friend _thickness As Double

        Public Sub New()
        End Sub

        Public Property Center As Point3d
            Get
                Return _center
            End Get
            Set(value As Point3d)
                _center = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return _normal
            End Get
            Set(value As Vector3d)
                _normal = value.GetNormal()
            End Set
        End Property

        Public Property Radius As Double
            Get
                Return _radius
            End Get
            Set(value As Double)
                _radius = value
            End Set
        End Property

        Public Property StartAngle As Double
            Get
                Return _startAngle
            End Get
            Set(value As Double)
                _startAngle = Geo2.Norm(value)
            End Set
        End Property

        Public Property EndAngle As Double
            Get
                Return _endAngle
            End Get
            Set(value As Double)
                _endAngle = Geo2.Norm(value)
            End Set
        End Property

        Public Property Thickness As Double
            Get
                Return _thickness
            End Get
            Set(value As Double)
                _thickness = value
            End Set
        End Property

        Public ReadOnly Property TotalAngle As Double
            Get
                Dim t = _endAngle - _startAngle
                While t <= 0 : t += 2 * Math.PI : End While
                Return t
            End Get
        End Property

        Public Shadows ReadOnly Property Length As Double
            Get
                Return _radius * TotalAngle
            End Get
        End Property

        Public Overrides Property Closed As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Return New List(Of CurveSeg) From {CurveSeg.Arc(_center, _normal, _radius, _startAngle, _startAngle + TotalAngle)}
        End Function

        Friend Overrides Function ParamOf(index As Integer, fraction As Double) As Double
            Return _startAngle + fraction * TotalAngle
        End Function

        Friend Overrides Sub SegOf(param As Double, ByRef index As Integer, ByRef fraction As Double)
            index = 0 : fraction = (param - _startAngle) / TotalAngle
        End Sub

        Friend Overrides Function FromSegments(segs As List(Of CurveSeg)) As Curve
            If segs.Count = 1 AndAlso segs(0).IsArc Then
                Dim s = segs(0)
                Return New Arc() With {._center = s.Center, ._normal = s.Normal, ._radius = s.Radius, ._startAngle = Geo2.Norm(s.A0), ._endAngle = Geo2.Norm(s.A1), ._thickness = _thickness}
            End If
            Return MyBase.FromSegments(segs)
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Geo2.TransformArc(transform, _center, _normal, _radius, _startAngle, _endAngle)
        End Sub

        Friend Overrides Function ListLines() As List(Of String)
            Return New List(Of String) From {"center point, " & _center.ToString(), "radius " & Geo2.Num(_radius), "start angle " & Geo2.Num(_startAngle * 180 / Math.PI), "end angle " & Geo2.Num(_endAngle * 180 / Math.PI), "length " & Geo2.Num(Length)}
        End Function
    End Class

    Public Class Circle
        Inherits Curve
        Friend _center As Point3d
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _radius As Double
        Friend _thickness As Double

        Public Sub New()
        End Sub

        Public Sub New(center As Point3d, normal As Vector3d, radius As Double)
            _center = center : _normal = normal.GetNormal() : _radius = radius
        End Sub

        Public Property Center As Point3d
            Get
                Return _center
            End Get
            Set(value As Point3d)
                _center = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return _normal
            End Get
            Set(value As Vector3d)
                _normal = value.GetNormal()
            End Set
        End Property

        Public Property Radius As Double
            Get
                Return _radius
            End Get
            Set(value As Double)
                _radius = value
            End Set
        End Property

        Public Property Thickness As Double
            Get
                Return _thickness
            End Get
            Set(value As Double)
                _thickness = value
            End Set
        End Property

        Public Overrides Property Closed As Boolean
            Get
                Return True
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Return New List(Of CurveSeg) From {CurveSeg.Arc(_center, _normal, _radius, 0, 2 * Math.PI)}
        End Function

        Friend Overrides Function ParamOf(index As Integer, fraction As Double) As Double
            Return fraction * 2 * Math.PI
        End Function

        Friend Overrides Sub SegOf(param As Double, ByRef index As Integer, ByRef fraction As Double)
            index = 0 : fraction = param / (2 * Math.PI)
        End Sub

        Friend Overrides Function SubCurve(p0 As Double, p1 As Double) As Curve
            Return New Arc() With {._center = _center, ._normal = _normal, ._radius = _radius, ._startAngle = Geo2.Norm(p0), ._endAngle = Geo2.Norm(p1), ._thickness = _thickness}
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim sa = 0.0, ea = 2 * Math.PI
            Geo2.TransformArc(transform, _center, _normal, _radius, sa, ea)
        End Sub

        Friend Overrides Function ListLines() As List(Of String)
            Return New List(Of String) From {"center point, " & _center.ToString(), "radius " & Geo2.Num(_radius), "circumference " & Geo2.Num(2 * Math.PI * _radius), "area " & Geo2.Num(Math.PI * _radius * _radius)}
        End Function
    End Class

    ' Parameters of an ellipse are its angles (start and end angle are taken as parameters).
    Public Class Ellipse
        Inherits Curve
        Friend _center As Point3d
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _majorAxis As Vector3d = Vector3d.XAxis
        Friend _ratio As Double = 1
        Friend _startAngle As Double
        Friend _endAngle As Double = 2 * Math.PI
        Private Const N As Integer = 128

        Friend Sub New()
        End Sub

        Public Sub New(center As Point3d, unitNormal As Vector3d, majorAxis As Vector3d, radiusRatio As Double, startAngle As Double, endAngle As Double)
            _center = center : _normal = unitNormal.GetNormal() : _majorAxis = majorAxis : _ratio = radiusRatio
            _startAngle = startAngle : _endAngle = endAngle
            If _endAngle <= _startAngle Then _endAngle += 2 * Math.PI
        End Sub

        Public Property Center As Point3d
            Get
                Return _center
            End Get
            Set(value As Point3d)
                _center = value
            End Set
        End Property

        Public Property RadiusRatio As Double
            Get
                Return _ratio
            End Get
            Set(value As Double)
                _ratio = value
            End Set
        End Property

        Public Property StartAngle As Double
            Get
                Return _startAngle
            End Get
            Set(value As Double)
                _startAngle = value
            End Set
        End Property

        Public Property EndAngle As Double
            Get
                Return _endAngle
            End Get
            Set(value As Double)
                _endAngle = value
            End Set
        End Property

        Public Overrides Property Closed As Boolean
            Get
                Return _endAngle - _startAngle >= 2 * Math.PI - 0.000000001
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Friend Function PointAtAngle(u As Double) As Point3d
            Dim minor = _normal.CrossProduct(_majorAxis) * _ratio
            Return _center.Add(_majorAxis * Math.Cos(u)).Add(minor * Math.Sin(u))
        End Function

        ''' <summary>
        ''' AutoCAD's Ellipse is an exact curve; this stub replaces it with 128 chords of equal
        ''' parameter step, so any length, area, intersection or closest point worked from these
        ''' segments is only near the true ellipse.
        ''' </summary>
        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            Dim span = _endAngle - _startAngle
            For i = 0 To N - 1
                segs.Add(CurveSeg.Line(PointAtAngle(_startAngle + span * i / N), PointAtAngle(_startAngle + span * (i + 1) / N)))
            Next
            Return segs
        End Function

        Friend Overrides Function ParamOf(index As Integer, fraction As Double) As Double
            Return _startAngle + (_endAngle - _startAngle) * (index + fraction) / N
        End Function

        Friend Overrides Sub SegOf(param As Double, ByRef index As Integer, ByRef fraction As Double)
            Dim t = (param - _startAngle) / (_endAngle - _startAngle) * N
            index = Math.Max(0, Math.Min(N - 1, CInt(Math.Floor(t))))
            fraction = t - index
        End Sub

        Friend Overrides Function SubCurve(p0 As Double, p1 As Double) As Curve
            Return New Ellipse(_center, _normal, _majorAxis, _ratio, p0, p1)
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _center = _center.TransformBy(transform)
            _majorAxis = _majorAxis.TransformBy(transform)
            _normal = _normal.TransformBy(transform).GetNormal()
        End Sub
    End Class

    ' A spline evaluated plainly: through its fit points, or as the B-spline of its control points sampled into short lines.
    Public Class Spline
        Inherits Curve
        Friend _degree As Integer = 3
        Friend _rational As Boolean
        Friend _closed As Boolean
        Friend _periodic As Boolean
        Friend _control As New List(Of Point3d)
        Friend _knots As New List(Of Double)
        Friend _weights As New List(Of Double)
        Friend _fit As New List(Of Point3d)

        Friend Sub New()
        End Sub

        Public Sub New(degree As Integer, rational As Boolean, closed As Boolean, periodic As Boolean, controlPoints As Point3dCollection, knots As DoubleCollection, weights As DoubleCollection, controlPointTolerance As Double, knotTolerance As Double)
            _degree = degree : _rational = rational : _closed = closed : _periodic = periodic
            _control.AddRange(controlPoints.Items)
            _knots.AddRange(knots.Items)
            _weights.AddRange(weights.Items)
        End Sub

        ' A spline fitted through the points (order = degree + 1; the stand-in keeps them as its fit and control points).
        Public Sub New(fitPoints As Point3dCollection, order As Integer, fitTolerance As Double)
            _degree = Math.Max(1, order - 1)
            _fit.AddRange(fitPoints.Items)
            _control.AddRange(fitPoints.Items)
        End Sub

        Public ReadOnly Property HasFitData As Boolean
            Get
                Return _fit.Count > 0
            End Get
        End Property

        Public ReadOnly Property IsRational As Boolean
            Get
                Return _rational
            End Get
        End Property

        Public Overrides ReadOnly Property IsPeriodic As Boolean
            Get
                Return _periodic
            End Get
        End Property

        Public ReadOnly Property NumControlPoints As Integer
            Get
                Return _control.Count
            End Get
        End Property

        Public ReadOnly Property NumFitPoints As Integer
            Get
                Return _fit.Count
            End Get
        End Property

        Public Function GetControlPointAt(index As Integer) As Point3d
            Return _control(index)
        End Function

        Public Sub SetControlPointAt(index As Integer, point As Point3d)
            _control(index) = point
        End Sub

        Public Function GetFitPointAt(index As Integer) As Point3d
            Return _fit(index)
        End Function

        Public Sub SetFitPointAt(index As Integer, point As Point3d)
            _fit(index) = point
        End Sub

        Public Overrides Property Closed As Boolean
            Get
                Return _closed
            End Get
            Set(value As Boolean)
                _closed = value
            End Set
        End Property

        Friend Function SamplePoints() As List(Of Point3d)
            ' A spline with fit points becomes straight lines through those points here, while
            ' AutoCAD's spline passes smoothly through them; only splines given by control points
            ' are evaluated as true B-splines.
            If _fit.Count > 0 Then
                Dim f As New List(Of Point3d)(_fit)
                If _closed AndAlso f.Count > 1 Then f.Add(f(0))
                Return f
            End If
            Dim pts As New List(Of Point3d)
            Dim n = _control.Count
            If n = 0 Then Return pts
            Dim p = Math.Max(1, Math.Min(_degree, n - 1))
            Dim k As New List(Of Double)(_knots)
            If k.Count <> n + p + 1 Then
                k.Clear()
                For i = 0 To n + p
                    k.Add(Math.Max(0, Math.Min(n - p, i - p)))
                Next
            End If
            Dim w As New List(Of Double)(_weights)
            While w.Count < n : w.Add(1.0) : End While
            Dim t0 = k(p), t1 = k(n)
            Dim steps = 16 * Math.Max(1, n - p)
            For s = 0 To steps
                pts.Add(DeBoor(t0 + (t1 - t0) * s / steps, p, k, w))
            Next
            Return pts
        End Function

        Private Function DeBoor(t As Double, p As Integer, k As List(Of Double), w As List(Of Double)) As Point3d
            Dim n = _control.Count
            Dim span = p
            While span < n - 1 AndAlso t >= k(span + 1) : span += 1 : End While
            Dim d(p)() As Double, ws(p) As Double
            For j = 0 To p
                Dim c = _control(span - p + j), wt = w(span - p + j)
                d(j) = {c.X * wt, c.Y * wt, c.Z * wt}
                ws(j) = wt
            Next
            For r = 1 To p
                For j = p To r Step -1
                    Dim i = span - p + j
                    Dim den = k(i + p - r + 1) - k(i)
                    Dim a = If(den = 0, 0.0, (t - k(i)) / den)
                    d(j) = {(1 - a) * d(j - 1)(0) + a * d(j)(0), (1 - a) * d(j - 1)(1) + a * d(j)(1), (1 - a) * d(j - 1)(2) + a * d(j)(2)}
                    ws(j) = (1 - a) * ws(j - 1) + a * ws(j)
                Next
            Next
            Return New Point3d(d(p)(0) / ws(p), d(p)(1) / ws(p), d(p)(2) / ws(p))
        End Function

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim pts = SamplePoints()
            Dim segs As New List(Of CurveSeg)
            For i = 0 To pts.Count - 2
                segs.Add(CurveSeg.Line(pts(i), pts(i + 1)))
            Next
            Return segs
        End Function

        Friend Overrides Function FromSegments(segs As List(Of CurveSeg)) As Curve
            Dim s As New Spline() With {._degree = _degree}
            For Each g In segs
                s._fit.Add(g.P0)
            Next
            If segs.Count > 0 Then s._fit.Add(segs(segs.Count - 1).P1)
            s._control.AddRange(s._fit)
            Return s
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            For i = 0 To _control.Count - 1
                _control(i) = _control(i).TransformBy(transform)
            Next
            For i = 0 To _fit.Count - 1
                _fit(i) = _fit(i).TransformBy(transform)
            Next
        End Sub
    End Class

    Public Class Ray
        Inherits Curve
        Friend _base As Point3d
        Friend _dir As Vector3d = Vector3d.XAxis

        Public Sub New()
        End Sub

        Public Property BasePoint As Point3d
            Get
                Return _base
            End Get
            Set(value As Point3d)
                _base = value
            End Set
        End Property

        Public Property SecondPoint As Point3d
            Get
                Return _base.Add(_dir)
            End Get
            Set(value As Point3d)
                Dim v = _base.GetVectorTo(value)
                If v.Length > 0 Then _dir = v.GetNormal()
            End Set
        End Property

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim s = CurveSeg.Line(_base, _base.Add(_dir))
            s.Inf1 = True
            Return New List(Of CurveSeg) From {s}
        End Function

        Friend Overrides Function ParamOf(index As Integer, fraction As Double) As Double
            Return fraction
        End Function

        Friend Overrides Sub SegOf(param As Double, ByRef index As Integer, ByRef fraction As Double)
            index = 0 : fraction = param
        End Sub

        Public Overrides ReadOnly Property EndParam As Double
            Get
                Return 1.0E+100
            End Get
        End Property

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Return New Extents3d(_base, _base)
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _base = _base.TransformBy(transform)
            _dir = _dir.TransformBy(transform).GetNormal()
        End Sub
    End Class

    Public Class Xline
        Inherits Curve
        Friend _base As Point3d
        Friend _dir As Vector3d = Vector3d.XAxis

        Public Sub New()
        End Sub

        Public Property BasePoint As Point3d
            Get
                Return StartPoint
            End Get
            Set(value As Point3d)
                StartPoint = value
            End Set
        End Property

        Public Property SecondPoint As Point3d
            Get
                Return EndPoint
            End Get
            Set(value As Point3d)
                EndPoint = value
            End Set
        End Property

        Public Overrides Property StartPoint As Point3d
            Get
                Return _base
            End Get
            Set(value As Point3d)
                _base = value
            End Set
        End Property

        Public Overrides Property EndPoint As Point3d
            Get
                Return _base.Add(_dir)
            End Get
            Set(value As Point3d)
                Dim v = _base.GetVectorTo(value)
                If v.Length > 0 Then _dir = v.GetNormal()
            End Set
        End Property

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim s = CurveSeg.Line(_base, _base.Add(_dir))
            s.Inf0 = True : s.Inf1 = True
            Return New List(Of CurveSeg) From {s}
        End Function

        Friend Overrides Function ParamOf(index As Integer, fraction As Double) As Double
            Return fraction
        End Function

        Friend Overrides Sub SegOf(param As Double, ByRef index As Integer, ByRef fraction As Double)
            index = 0 : fraction = param
        End Sub

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Return New Extents3d(_base, _base)
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _base = _base.TransformBy(transform)
            _dir = _dir.TransformBy(transform).GetNormal()
        End Sub
    End Class

    Public Class DBPoint
        Inherits Entity
        Friend _position As Point3d
        Friend _normal As Vector3d = Vector3d.ZAxis

        Friend Sub New()
        End Sub

        Public Sub New(position As Point3d)
            _position = position
        End Sub

        Public Property Position As Point3d
            Get
                Return _position
            End Get
            Set(value As Point3d)
                _position = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return _normal
            End Get
            Set(value As Vector3d)
                _normal = value.GetNormal()
            End Set
        End Property

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Return New Extents3d(_position, _position)
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _position = _position.TransformBy(transform)
            _normal = _normal.TransformBy(transform).GetNormal()
        End Sub
    End Class

    ' A vertex of a lightweight polyline, in the polyline's OCS.
    Friend Class PolyVertex
        Friend X As Double
        Friend Y As Double
        Friend Bulge As Double
        Friend StartWidth As Double
        Friend EndWidth As Double
    End Class

    Public Class Polyline
        Inherits Curve
        Friend _verts As New List(Of PolyVertex)
        Friend _closed As Boolean
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _elevation As Double
        Friend _thickness As Double
        Friend _plinegen As Boolean

        Public Sub New()
        End Sub

        Public Sub New(vertices As Integer)
            _verts.Capacity = Math.Max(0, vertices)
        End Sub

        Private Function V(index As Integer) As PolyVertex
            If index < 0 OrElse index >= _verts.Count Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eInvalidIndex")
            Return _verts(index)
        End Function

        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            _verts.Insert(Math.Max(0, Math.Min(index, _verts.Count)), New PolyVertex With {.X = pt.X, .Y = pt.Y, .Bulge = bulge, .StartWidth = startWidth, .EndWidth = endWidth})
        End Sub

        Public Sub RemoveVertexAt(index As Integer)
            V(index)
            _verts.RemoveAt(index)
        End Sub

        Public Function GetPoint3dAt(value As Integer) As Point3d
            Dim p = V(value)
            Return Geo.FromOcs(p.X, p.Y, _elevation, _normal)
        End Function

        Friend Function GetPoint2dAt(index As Integer) As Point2d
            Dim p = V(index)
            Return New Point2d(p.X, p.Y)
        End Function

        Public Sub SetPointAt(index As Integer, pt As Point2d)
            Dim p = V(index)
            p.X = pt.X : p.Y = pt.Y
        End Sub

        Public Function GetBulgeAt(index As Integer) As Double
            Return V(index).Bulge
        End Function

        Public Function GetStartWidthAt(index As Integer) As Double
            Return V(index).StartWidth
        End Function

        Public Function GetEndWidthAt(index As Integer) As Double
            Return V(index).EndWidth
        End Function

        Public Sub SetBulgeAt(index As Integer, bulge As Double)
            V(index).Bulge = bulge
        End Sub

        Public Sub SetStartWidthAt(index As Integer, startWidth As Double)
            V(index).StartWidth = startWidth
        End Sub

        Public Sub SetEndWidthAt(index As Integer, endWidth As Double)
            V(index).EndWidth = endWidth
        End Sub

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return _verts.Count
            End Get
        End Property

        Public ReadOnly Property HasBulges As Boolean
            Get
                Return _verts.Any(Function(p) p.Bulge <> 0)
            End Get
        End Property

        Public ReadOnly Property HasWidth As Boolean
            Get
                Return _verts.Any(Function(p) p.StartWidth <> 0 OrElse p.EndWidth <> 0)
            End Get
        End Property

        ' The common width of every segment, or 0 when they differ.
        Public Property ConstantWidth As Double
            Get
                If _verts.Count = 0 Then Return 0
                Dim w = _verts(0).StartWidth
                For Each p In _verts
                    If p.StartWidth <> w OrElse p.EndWidth <> w Then Return 0
                Next
                Return w
            End Get
            Set(value As Double)
                For Each p In _verts
                    p.StartWidth = value : p.EndWidth = value
                Next
            End Set
        End Property

        Public Property Elevation As Double
            Get
                Return _elevation
            End Get
            Set(value As Double)
                _elevation = value
            End Set
        End Property

        Public Property Thickness As Double
            Get
                Return _thickness
            End Get
            Set(value As Double)
                _thickness = value
            End Set
        End Property

        Public Property Plinegen As Boolean
            Get
                Return _plinegen
            End Get
            Set(value As Boolean)
                _plinegen = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return _normal
            End Get
            Set(value As Vector3d)
                _normal = value.GetNormal()
            End Set
        End Property

        Public Overrides Property Closed As Boolean
            Get
                Return _closed
            End Get
            Set(value As Boolean)
                _closed = value
            End Set
        End Property

        Public Overrides Property StartPoint As Point3d
            Get
                If _verts.Count = 0 Then Return Point3d.Origin
                Return GetPoint3dAt(0)
            End Get
            Set(value As Point3d)
                Dim q = Geo.ToOcs(value, _normal)
                SetPointAt(0, New Point2d(q.X, q.Y))
            End Set
        End Property

        Public Overrides Property EndPoint As Point3d
            Get
                If _verts.Count = 0 Then Return Point3d.Origin
                Return If(_closed, GetPoint3dAt(0), GetPoint3dAt(_verts.Count - 1))
            End Get
            Set(value As Point3d)
                Dim q = Geo.ToOcs(value, _normal)
                SetPointAt(_verts.Count - 1, New Point2d(q.X, q.Y))
            End Set
        End Property

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            Dim n = _verts.Count
            Dim last = If(_closed, n - 1, n - 2)
            For i = 0 To last
                Dim j = (i + 1) Mod n
                segs.Add(CurveSeg.FromBulge(GetPoint3dAt(i), GetPoint3dAt(j), _verts(i).Bulge, _normal))
            Next
            Return segs
        End Function

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                If _verts.Count = 1 Then Return New Extents3d(GetPoint3dAt(0), GetPoint3dAt(0))
                Return MyBase.GeometricExtents
            End Get
        End Property

        Friend Overrides Function FromSegments(segs As List(Of CurveSeg)) As Curve
            Dim pl = Geo.PolylineFrom(segs, Me)
            Dim p2 = TryCast(pl, Polyline)
            If p2 IsNot Nothing AndAlso p2._normal.DotProduct(_normal) < 0 Then p2.Flip()
            Return pl
        End Function

        ' Same curve seen from the other side of its plane.
        Friend Sub Flip()
            Dim pts As New List(Of Point3d)
            For i = 0 To _verts.Count - 1
                pts.Add(GetPoint3dAt(i))
            Next
            _normal = -_normal
            For i = 0 To _verts.Count - 1
                Dim q = Geo.ToOcs(pts(i), _normal)
                _verts(i).X = q.X : _verts(i).Y = q.Y : _verts(i).Bulge = -_verts(i).Bulge
                _elevation = q.Z
            Next
        End Sub

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim pts As New List(Of Point3d)
            For i = 0 To _verts.Count - 1
                pts.Add(GetPoint3dAt(i).TransformBy(transform))
            Next
            Dim x = Geo.OcsX(_normal).TransformBy(transform), y = Geo.OcsY(_normal).TransformBy(transform)
            Dim n = x.CrossProduct(y).GetNormal()
            Dim mirrored = n.DotProduct(_normal.TransformBy(transform)) < 0
            _normal = _normal.TransformBy(transform).GetNormal()
            Dim s = transform.ScaleFactor
            For i = 0 To _verts.Count - 1
                Dim q = Geo.ToOcs(pts(i), _normal)
                _verts(i).X = q.X : _verts(i).Y = q.Y
                If mirrored Then _verts(i).Bulge = -_verts(i).Bulge
                _verts(i).StartWidth *= s : _verts(i).EndWidth *= s
                _elevation = q.Z
            Next
            _thickness *= s
        End Sub

        Public Overrides Sub Explode(entitySet As DBObjectCollection)
            For Each seg In GetSegments()
                Dim e As Entity
                If seg.IsArc Then
                    e = New Arc() With {._center = seg.Center, ._normal = seg.Normal, ._radius = seg.Radius, ._startAngle = Geo2.Norm(seg.A0), ._endAngle = Geo2.Norm(seg.A1), ._thickness = _thickness}
                Else
                    e = New Line(seg.P0, seg.P1) With {._normal = _normal, ._thickness = _thickness}
                End If
                e.SetPropertiesFrom(Me)
                entitySet.Add(e)
            Next
        End Sub

        Friend Overrides Function ListLines() As List(Of String)
            Dim l As New List(Of String) From {If(_closed, "Closed", "Open"), "Constant width " & Geo2.Num(ConstantWidth), "area " & Geo2.Num(Area), "length " & Geo2.Num(Length)}
            For i = 0 To _verts.Count - 1
                l.Add("at point " & GetPoint3dAt(i).ToString())
            Next
            Return l
        End Function
    End Class

    Public Enum Poly2dType
        SimplePoly = 0
    End Enum

    Public Enum Poly3dType
        SimplePoly = 0
    End Enum

    Public Enum Vertex2dType
        SplineFitVertex = 8
    End Enum

    Public Enum Vertex3dType
        FitVertex = 2
    End Enum

    Public Class Vertex2d
        Inherits Entity
        Friend _position As Point3d
        Friend _bulge As Double
        Friend _vertexType As Vertex2dType
        Friend _startWidth As Double
        Friend _endWidth As Double

        Public Sub New()
        End Sub

        Public Property Position As Point3d
            Get
                Return _position
            End Get
            Set(value As Point3d)
                _position = value
            End Set
        End Property

        Public Property Bulge As Double
            Get
                Return _bulge
            End Get
            Set(value As Double)
                _bulge = value
            End Set
        End Property

        Public Property VertexType As Vertex2dType
            Get
                Return _vertexType
            End Get
            Set(value As Vertex2dType)
                _vertexType = value
            End Set
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _position = _position.TransformBy(transform)
        End Sub
    End Class

    Public Class PolylineVertex3d
        Inherits Entity
        Friend _position As Point3d
        Friend _vertexType As Vertex3dType

        Public Sub New()
        End Sub

        Public Property Position As Point3d
            Get
                Return _position
            End Get
            Set(value As Point3d)
                _position = value
            End Set
        End Property

        Public Property VertexType As Vertex3dType
            Get
                Return _vertexType
            End Get
            Set(value As Vertex3dType)
                _vertexType = value
            End Set
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _position = _position.TransformBy(transform)
        End Sub
    End Class

    ' Polylines whose vertices are objects of their own: enumerating one gives the vertex ids.
    Public MustInherit Class VertexPolyline
        Inherits Curve
        Implements IEnumerable
        Friend _vertexIds As New List(Of ObjectId)
        <NotKept> Friend _pending As New List(Of Entity)
        Friend _closed As Boolean

        Friend Sub New()
        End Sub

        Friend Overrides Sub OnLoaded()
            _pending = New List(Of Entity)
        End Sub

        ' The vertices that are not erased, in order.
        Friend Function Vertices() As List(Of Entity)
            Dim l As New List(Of Entity)
            If _db Is Nothing Then
                l.AddRange(_pending)
            Else
                For Each id In _vertexIds
                    Dim v = TryCast(id.Target, Entity)
                    If v IsNot Nothing AndAlso Not v._erased Then l.Add(v)
                Next
            End If
            Return l
        End Function

        Friend MustOverride Function PositionOf(v As Entity) As Point3d

        ' Adds a vertex at the end: to the database when the polyline is in one, else pending.
        Friend Function AddVertex(v As Entity) As ObjectId
            If _db Is Nothing Then _pending.Add(v) : Return ObjectId.Null
            Geo.Touch(Me)
            _vertexIds.Add(_db.AddObject(v, ObjectId))
            Return v.ObjectId
        End Function

        Friend Overrides Sub OnAddedToDatabase()
            For Each v In _pending
                _db.AddObject(v, ObjectId)
                _vertexIds.Add(v.ObjectId)
            Next
            _pending.Clear()
        End Sub

        Public Overrides Function Clone() As Object
            Dim c = DirectCast(MyBase.Clone(), VertexPolyline)
            c._pending = New List(Of Entity)
            For Each v In Vertices()
                c._pending.Add(DirectCast(v.Clone(), Entity))
            Next
            c._vertexIds = New List(Of ObjectId)
            Return c
        End Function

        Public Overrides Sub [Erase]()
            MyBase.Erase()
            For Each id In _vertexIds
                Dim v = id.Target
                If v IsNot Nothing Then Geo.Touch(v) : v._erased = True
            Next
        End Sub

        Public Overrides Property Closed As Boolean
            Get
                Return _closed
            End Get
            Set(value As Boolean)
                _closed = value
            End Set
        End Property

        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of ObjectId)(_vertexIds).GetEnumerator()
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            For Each v In Vertices()
                Geo.Touch(v)
                v.TransformBy(transform)
            Next
        End Sub

        Public Overrides Sub Explode(entitySet As DBObjectCollection)
            For Each seg In GetSegments()
                Dim e As Entity
                If seg.IsArc Then
                    e = New Arc() With {._center = seg.Center, ._normal = seg.Normal, ._radius = seg.Radius, ._startAngle = Geo2.Norm(seg.A0), ._endAngle = Geo2.Norm(seg.A1)}
                Else
                    e = New Line(seg.P0, seg.P1)
                End If
                e.SetPropertiesFrom(Me)
                entitySet.Add(e)
            Next
        End Sub
    End Class

    ' Vertex positions are world points.
    Public Class Polyline2d
        Inherits VertexPolyline
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _elevation As Double
        Friend _thickness As Double
        Friend _polyType As Poly2dType

        Public Sub New()
        End Sub

        Public Function AppendVertex(vertexToAppend As Vertex2d) As ObjectId
            Return AddVertex(vertexToAppend)
        End Function

        Public Property Normal As Vector3d
            Get
                Return _normal
            End Get
            Set(value As Vector3d)
                _normal = value.GetNormal()
            End Set
        End Property

        Public Property Elevation As Double
            Get
                Return _elevation
            End Get
            Set(value As Double)
                _elevation = value
            End Set
        End Property

        Public Property Thickness As Double
            Get
                Return _thickness
            End Get
            Set(value As Double)
                _thickness = value
            End Set
        End Property

        Public Property PolyType As Poly2dType
            Get
                Return _polyType
            End Get
            Set(value As Poly2dType)
                _polyType = value
            End Set
        End Property

        Friend Overrides Function PositionOf(v As Entity) As Point3d
            Return DirectCast(v, Vertex2d)._position
        End Function

        Public Function VertexPosition(vertex As Vertex2d) As Point3d
            Return PositionOf(vertex)
        End Function

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim vs = Vertices().Cast(Of Vertex2d)().ToList()
            Dim fit = vs.Where(Function(x) x._vertexType = Vertex2dType.SplineFitVertex).ToList()
            If fit.Count > 1 Then vs = fit
            Dim segs As New List(Of CurveSeg)
            Dim n = vs.Count
            Dim last = If(_closed, n - 1, n - 2)
            For i = 0 To last
                Dim a = vs(i), b = vs((i + 1) Mod n)
                segs.Add(CurveSeg.FromBulge(a._position, b._position, If(fit.Count > 1, 0, a._bulge), _normal))
            Next
            Return segs
        End Function

        Friend Overrides Function FromSegments(segs As List(Of CurveSeg)) As Curve
            Dim p As New Polyline2d() With {._normal = _normal, ._elevation = _elevation}
            For Each s In segs
                p._pending.Add(New Vertex2d() With {._position = s.P0, ._bulge = s.BulgeAbout(_normal)})
            Next
            If segs.Count > 0 Then
                If segs.Count > 1 AndAlso segs(0).P0.DistanceTo(segs(segs.Count - 1).P1) <= Geo.Tol Then
                    p._closed = True
                Else
                    p._pending.Add(New Vertex2d() With {._position = segs(segs.Count - 1).P1})
                End If
            End If
            Return p
        End Function
    End Class

    Public Class Polyline3d
        Inherits VertexPolyline
        Friend _polyType As Poly3dType

        Friend Sub New()
        End Sub

        Public Sub New(polyType As Poly3dType, vertices As Point3dCollection, closed As Boolean)
            _polyType = polyType
            _closed = closed
            For Each p As Point3d In vertices
                _pending.Add(New PolylineVertex3d() With {._position = p})
            Next
        End Sub

        Public Function AppendVertex(vertexToAppend As PolylineVertex3d) As ObjectId
            Return AddVertex(vertexToAppend)
        End Function

        Friend Overrides Function PositionOf(v As Entity) As Point3d
            Return DirectCast(v, PolylineVertex3d)._position
        End Function

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim vs = Vertices().Cast(Of PolylineVertex3d)().ToList()
            Dim fit = vs.Where(Function(x) x._vertexType = Vertex3dType.FitVertex).ToList()
            If fit.Count > 1 Then vs = fit
            Dim segs As New List(Of CurveSeg)
            Dim n = vs.Count
            Dim last = If(_closed, n - 1, n - 2)
            For i = 0 To last
                segs.Add(CurveSeg.Line(vs(i)._position, vs((i + 1) Mod n)._position))
            Next
            Return segs
        End Function

        Friend Overrides Function FromSegments(segs As List(Of CurveSeg)) As Curve
            Dim pts As New Point3dCollection()
            For Each s In segs
                If s.IsArc Then
                    For k = 0 To 15
                        pts.Add(s.PointAt(k / 16.0))
                    Next
                Else
                    pts.Add(s.P0)
                End If
            Next
            Dim closedLoop = segs.Count > 1 AndAlso segs(0).P0.DistanceTo(segs(segs.Count - 1).P1) <= Geo.Tol
            If segs.Count > 0 AndAlso Not closedLoop Then pts.Add(segs(segs.Count - 1).P1)
            Return New Polyline3d(_polyType, pts, closedLoop)
        End Function
    End Class

End Namespace
