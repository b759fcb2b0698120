Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>Points along, and plan arcs from, geometric circular arcs.</summary>
Public Module ExtCircularArc

    ''' <summary>
    ''' Points along the arc, spaced so that no chord strays more than MidOrd (the middle ordinate)
    ''' from it; 0 or less means a thousandth of the radius. An open arc gives only its inner
    ''' points, so the caller adds the ends. A full circle gives all its points from the start.
    ''' </summary>
    Public Function Points(ByVal ArcObj As CircularArc3d, ByVal MidOrd As Double) As List(Of Point3d)
        Dim PntLst As New List(Of Point3d)
        Dim RadVal As Double = ArcObj.Radius, TotAng As Double = ArcObj.EndAngle - ArcObj.StartAngle
        If MidOrd <= 0 Then MidOrd = RadVal * 0.001
        Dim IsFul As Boolean = TotAng >= 2 * Math.PI - 0.000000001
        ' A chord spanning angle a strays r(1 - cos(a/2)) from its arc.
        Dim StpAng As Double = If(MidOrd >= RadVal, Math.PI, 2 * Math.Acos(1 - MidOrd / RadVal))
        Dim SegCnt As Integer = Math.Max(If(IsFul, 3, 1), CInt(Math.Ceiling(TotAng / StpAng - 0.000000001)))
        Dim RefVec As Vector3d = ArcObj.ReferenceVector.GetNormal(), OrtVec As Vector3d = ArcObj.Normal.CrossProduct(RefVec).GetNormal()
        For SegIdx As Integer = If(IsFul, 0, 1) To SegCnt - 1
            Dim WrkAng As Double = ArcObj.StartAngle + TotAng * SegIdx / SegCnt
            PntLst.Add(ArcObj.Center + RefVec * (RadVal * Math.Cos(WrkAng)) + OrtVec * (RadVal * Math.Sin(WrkAng)))
        Next
        Return PntLst
    End Function

    ''' <summary>
    ''' A new plan arc (normal +Z, not in the database) with the arc's center, radius and ends. An
    ''' arc seen from below (normal -Z) runs clockwise in plan, so its ends swap.
    ''' </summary>
    Public Function ToArc2D(ByVal ArcObj As CircularArc3d) As Arc
        Dim CenPnt As Point3d = ArcObj.Center, StaPnt As Point3d = ArcObj.StartPoint, EndPnt As Point3d = ArcObj.EndPoint
        If ArcObj.Normal.Z < 0 Then
            Dim WrkPnt As Point3d = StaPnt : StaPnt = EndPnt : EndPnt = WrkPnt
        End If
        Dim NewArc As New Arc
        NewArc.Center = CenPnt : NewArc.Radius = ArcObj.Radius
        NewArc.StartAngle = Math.Atan2(StaPnt.Y - CenPnt.Y, StaPnt.X - CenPnt.X)
        NewArc.EndAngle = Math.Atan2(EndPnt.Y - CenPnt.Y, EndPnt.X - CenPnt.X)
        Return NewArc
    End Function

End Module
