Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>Polyline drawing and measuring helpers.</summary>
Public Module SupExtPolyline

    ''' <summary>
    ''' A drop shadow for the rectangle around CorPts: a polyline of width PlyWid along its right and
    ''' bottom sides, just outside them, with the corner rounded to radius FilRad.
    ''' </summary>
    Public Function PolyShadowRnd(ByVal CorPts As List(Of Point3d), ByVal PlyWid As Double, ByVal FilRad As Double) As Polyline
        Dim PlyObj As Polyline = PolyShadowSqr(CorPts, PlyWid)
        If FilRad <= 0 Then Return PlyObj
        ' The corner vertex gives way to two, joined by a quarter arc turning clockwise (bulge -tan(90/4)).
        Dim CorPnt As Point3d = PlyObj.GetPoint3dAt(1)
        PlyObj.SetPointAt(1, New Point2d(CorPnt.X, CorPnt.Y + FilRad))
        PlyObj.SetBulgeAt(1, -Math.Tan(Math.PI / 8))
        PlyObj.AddVertexAt(2, New Point2d(CorPnt.X - FilRad, CorPnt.Y), 0, 0, 0)
        PlyObj.ConstantWidth = PlyWid
        Return PlyObj
    End Function

    ''' <summary>
    ''' A drop shadow for the rectangle around CorPts: a polyline of width PlyWid along its right and
    ''' bottom sides, just outside them, from one width below the top to one width past the left.
    ''' </summary>
    Public Function PolyShadowSqr(ByVal CorPts As List(Of Point3d), ByVal PlyWid As Double) As Polyline
        Dim MinX As Double = CorPts.Min(Function(CorPnt) CorPnt.X), MaxX As Double = CorPts.Max(Function(CorPnt) CorPnt.X)
        Dim MinY As Double = CorPts.Min(Function(CorPnt) CorPnt.Y), MaxY As Double = CorPts.Max(Function(CorPnt) CorPnt.Y)
        Dim PlyObj As New Polyline(3)
        PlyObj.AddVertexAt(0, New Point2d(MaxX + PlyWid / 2, MaxY - PlyWid), 0, 0, 0)
        PlyObj.AddVertexAt(1, New Point2d(MaxX + PlyWid / 2, MinY - PlyWid / 2), 0, 0, 0)
        PlyObj.AddVertexAt(2, New Point2d(MinX + PlyWid, MinY - PlyWid / 2), 0, 0, 0)
        PlyObj.ConstantWidth = PlyWid : PlyObj.Elevation = CorPts(0).Z
        Return PlyObj
    End Function

    ''' <summary>
    ''' The azimuth (degrees clockwise from north) of the curve at Pnt, taken across DstStp before
    ''' and after it along the curve.
    ''' </summary>
    Public Function DirectionAtPoint(ByVal CrvObj As Curve, ByVal Pnt As Point3d, ByVal DstStp As Double) As Double
        Dim CrvLen As Double = CrvObj.GetDistanceAtParameter(CrvObj.EndParam)
        Dim PntDst As Double = CrvObj.GetDistAtPoint(CrvObj.GetClosestPointTo(Pnt, False))
        Return ExtMath.Azimuth(CrvObj.GetPointAtDist(Math.Max(0, PntDst - DstStp)), CrvObj.GetPointAtDist(Math.Min(CrvLen, PntDst + DstStp)))
    End Function

    ''' <summary>Sets the Z of Pnt to rise from BasPnt's by the grade (Percent: rise / run x 100) over their plan distance.</summary>
    Public Sub SetElevByGrade(ByRef Pnt As Point3d, ByVal BasPnt As Point3d, ByVal GrdVal As Double, ByVal GrdMth As GradeMethod)
        Dim RunDst As Double = Math.Sqrt((Pnt.X - BasPnt.X) ^ 2 + (Pnt.Y - BasPnt.Y) ^ 2)
        Pnt = New Point3d(Pnt.X, Pnt.Y, BasPnt.Z + RunDst * GrdVal / 100)
    End Sub

End Module
