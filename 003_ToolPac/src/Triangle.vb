Imports Autodesk.AutoCAD.Geometry

''' <summary>A 3D triangle with corners A, B and C.</summary>
Public Class Triangle

    Public Property PointA As Point3d
    Public Property PointB As Point3d
    Public Property PointC As Point3d

    Public Sub New(ByVal PntA As Point3d, ByVal PntB As Point3d, ByVal PntC As Point3d)
        PointA = PntA : PointB = PntB : PointC = PntC
    End Sub

    ''' <summary>Corner 0, 1 or 2 (A, B, C); any other index gives the centroid.</summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As Point3d
        Get
            Select Case Index
                Case 0 : Return PointA
                Case 1 : Return PointB
                Case 2 : Return PointC
                Case Else : Return New Point3d((PointA.X + PointB.X + PointC.X) / 3, (PointA.Y + PointB.Y + PointC.Y) / 3, (PointA.Z + PointB.Z + PointC.Z) / 3)
            End Select
        End Get
    End Property

    ''' <summary>The true (sloped) area.</summary>
    Public ReadOnly Property Area3D As Double
        Get
            Dim Ux As Double = PointB.X - PointA.X, Uy As Double = PointB.Y - PointA.Y, Uz As Double = PointB.Z - PointA.Z
            Dim Vx As Double = PointC.X - PointA.X, Vy As Double = PointC.Y - PointA.Y, Vz As Double = PointC.Z - PointA.Z
            Return Math.Sqrt((Uy * Vz - Uz * Vy) ^ 2 + (Uz * Vx - Ux * Vz) ^ 2 + (Ux * Vy - Uy * Vx) ^ 2) / 2
        End Get
    End Property

    ''' <summary>The plan area, positive when A, B, C run counter-clockwise.</summary>
    Public ReadOnly Property Area2D As Double
        Get
            Return ((PointB.X - PointA.X) * (PointC.Y - PointA.Y) - (PointC.X - PointA.X) * (PointB.Y - PointA.Y)) / 2
        End Get
    End Property

    ''' <summary>The level lines crossing the triangle at every multiple of Interval, one segment per level.</summary>
    Public Function Contours(ByVal Interval As Double) As List(Of Segment)
        Dim SegLst As New List(Of Segment)
        Dim Pts As Point3d() = {PointA, PointB, PointC}
        Dim MinZ As Double = Pts.Min(Function(p) p.Z), MaxZ As Double = Pts.Max(Function(p) p.Z)
        For Lvl As Long = CLng(Math.Ceiling(MinZ / Interval)) To CLng(Math.Floor(MaxZ / Interval))
            Dim Elv As Double = Lvl * Interval
            Dim Crs As New List(Of Point3d)
            For i As Integer = 0 To 2
                Dim P1 As Point3d = Pts(i), P2 As Point3d = Pts((i + 1) Mod 3)
                ' A corner on the level counts as above it, so each level crosses two edges or none.
                If (P1.Z >= Elv) <> (P2.Z >= Elv) Then Crs.Add(SupExtPoint3d.PartWayTo(P1, P2, (Elv - P1.Z) / (P2.Z - P1.Z)))
            Next
            If Crs.Count = 2 AndAlso Crs(0) <> Crs(1) Then SegLst.Add(New Segment(Crs(0), Crs(1)))
        Next
        Return SegLst
    End Function

End Class
