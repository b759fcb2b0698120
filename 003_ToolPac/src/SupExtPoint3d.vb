Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' Declared in the global namespace so unqualified IsValid(String) calls in namespace ToolPac bind to
' GenStrings; this module is reached qualified (SupExtPoint3d.X) or through its extension methods.
Namespace Global

    ''' <summary>
    ''' Point3d and point list helpers. A Boolean Use3D argument means: True compares or measures
    ''' with Z, False in plan (X and Y only).
    ''' </summary>
    Public Module SupExtPoint3d

        Private Const FuzzTol As Double = 0.000001

        ''' <summary>Centre of a point list by the given method; the plan centroid of the polygon for Standard.</summary>
        <Extension()> Friend Function Centroid(ByVal PntLst As List(Of Point3d), ByVal CenMth As ToolPac.GenShared.CentroidMethod) As Point3d
            Dim AvgPnt As New Point3d(PntLst.Average(Function(p) p.X), PntLst.Average(Function(p) p.Y), PntLst.Average(Function(p) p.Z))
            Select Case CenMth
                Case ToolPac.GenShared.CentroidMethod.Median
                    Return New Point3d(Median(PntLst.Select(Function(p) p.X)), Median(PntLst.Select(Function(p) p.Y)), Median(PntLst.Select(Function(p) p.Z)))
                Case ToolPac.GenShared.CentroidMethod.HalfExtents
                    Return New Point3d((PntLst.Min(Function(p) p.X) + PntLst.Max(Function(p) p.X)) / 2, (PntLst.Min(Function(p) p.Y) + PntLst.Max(Function(p) p.Y)) / 2, (PntLst.Min(Function(p) p.Z) + PntLst.Max(Function(p) p.Z)) / 2)
                Case ToolPac.GenShared.CentroidMethod.Standard, ToolPac.GenShared.CentroidMethod.AlwaysInside
                    ' Area-weighted centroid of the closed outline; a polygon without area falls back to the average.
                    Dim SumA As Double = 0, SumX As Double = 0, SumY As Double = 0
                    For i As Integer = 0 To PntLst.Count - 1
                        Dim P1 As Point3d = PntLst(i), P2 As Point3d = PntLst((i + 1) Mod PntLst.Count)
                        Dim Crs As Double = P1.X * P2.Y - P2.X * P1.Y
                        SumA += Crs : SumX += (P1.X + P2.X) * Crs : SumY += (P1.Y + P2.Y) * Crs
                    Next
                    If Math.Abs(SumA) < 0.000000000001 Then Return AvgPnt
                    Dim CenPnt As New Point3d(SumX / (3 * SumA), SumY / (3 * SumA), AvgPnt.Z)
                    If CenMth = ToolPac.GenShared.CentroidMethod.Standard OrElse ToolPac.SupExtExtents3d.Encloses(PntLst, CenPnt, True) Then Return CenPnt
                    ' AlwaysInside: middle of the widest stretch of the horizontal line through the centroid.
                    Dim Crx As New List(Of Double)
                    For i As Integer = 0 To PntLst.Count - 1
                        Dim P1 As Point3d = PntLst(i), P2 As Point3d = PntLst((i + 1) Mod PntLst.Count)
                        If (P1.Y > CenPnt.Y) <> (P2.Y > CenPnt.Y) Then Crx.Add(P1.X + (CenPnt.Y - P1.Y) * (P2.X - P1.X) / (P2.Y - P1.Y))
                    Next
                    Crx.Sort()
                    Dim BstX As Double = CenPnt.X, BstW As Double = -1
                    For i As Integer = 0 To Crx.Count - 2 Step 2
                        If Crx(i + 1) - Crx(i) > BstW Then BstW = Crx(i + 1) - Crx(i) : BstX = (Crx(i) + Crx(i + 1)) / 2
                    Next
                    Return New Point3d(BstX, CenPnt.Y, CenPnt.Z)
                Case Else
                    Return AvgPnt
            End Select
        End Function

        Private Function Median(ByVal Vals As IEnumerable(Of Double)) As Double
            Dim Srt As List(Of Double) = Vals.OrderBy(Function(v) v).ToList()
            Dim Mid As Integer = Srt.Count \ 2
            Return If(Srt.Count Mod 2 = 1, Srt(Mid), (Srt(Mid - 1) + Srt(Mid)) / 2)
        End Function

        ''' <summary>True when the points run clockwise in plan (negative signed area).</summary>
        <Extension()> Public Function Clockwise(ByVal PntLst As List(Of Point3d)) As Boolean
            Dim SumA As Double = 0
            For i As Integer = 0 To PntLst.Count - 1
                Dim P1 As Point3d = PntLst(i), P2 As Point3d = PntLst((i + 1) Mod PntLst.Count)
                SumA += P1.X * P2.Y - P2.X * P1.Y
            Next
            Return SumA < 0
        End Function

        ''' <summary>Distance between two points, in plan when Use3D is False.</summary>
        <Extension()> Public Function DistanceTo(ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal Use3D As Boolean) As Double
            Dim DltZ As Double = If(Use3D, Pnt2.Z - Pnt1.Z, 0)
            Return Math.Sqrt((Pnt2.X - Pnt1.X) ^ 2 + (Pnt2.Y - Pnt1.Y) ^ 2 + DltZ ^ 2)
        End Function

        Public Function First(ByVal PntLst As List(Of Point3d)) As Point3d
            Return PntLst(0)
        End Function

        Public Function Last(ByVal PntLst As List(Of Point3d)) As Point3d
            Return PntLst(PntLst.Count - 1)
        End Function

        ''' <summary>A copy of the points moved to elevation Elv.</summary>
        <Extension()> Public Function Flattened(ByVal PntLst As List(Of Point3d), Optional ByVal Elv As Double = 0) As List(Of Point3d)
            Return PntLst.Select(Function(p) New Point3d(p.X, p.Y, Elv)).ToList()
        End Function

        <Extension()> Public Function Flattened(ByVal Pnt As Point3d, Optional ByVal Elv As Double = 0) As Point3d
            Return New Point3d(Pnt.X, Pnt.Y, Elv)
        End Function

        ''' <summary>Equal within a small fuzz (1e-6), in plan when Use3D is False.</summary>
        Public Function FuzzEquals(ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal Use3D As Boolean) As Boolean
            Return DistanceTo(Pnt1, Pnt2, Use3D) <= FuzzTol
        End Function

        Public Function HalfWayTo(ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d) As Point3d
            Return PartWayTo(Pnt1, Pnt2, 0.5)
        End Function

        ''' <summary>True when every Z is the same; rounded to Decimals places, or exactly when Decimals is negative.</summary>
        <Extension()> Public Function IsFlat(ByVal PntLst As List(Of Point3d), ByVal Decimals As Integer) As Boolean
            If PntLst.Count = 0 Then Return True
            Dim RndZ As Func(Of Double, Double) = Function(z) If(Decimals < 0, z, Math.Round(z, Decimals))
            Dim BasZ As Double = RndZ(PntLst(0).Z)
            Return PntLst.All(Function(p) RndZ(p.Z) = BasZ)
        End Function

        ''' <summary>False for a point with a NaN, infinite or Double.MinValue/MaxValue (unset) coordinate.</summary>
        <Extension()> Public Function IsValid(ByVal Pnt As Point3d) As Boolean
            For Each Crd As Double In {Pnt.X, Pnt.Y, Pnt.Z}
                If Double.IsNaN(Crd) OrElse Double.IsInfinity(Crd) OrElse Crd = Double.MinValue OrElse Crd = Double.MaxValue Then Return False
            Next
            Return True
        End Function

        ''' <summary>The point at fraction Frc of the way from Pnt1 to Pnt2 (2.0 goes as far again beyond Pnt2).</summary>
        Public Function PartWayTo(ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal Frc As Double) As Point3d
            Return New Point3d(Pnt1.X + (Pnt2.X - Pnt1.X) * Frc, Pnt1.Y + (Pnt2.Y - Pnt1.Y) * Frc, Pnt1.Z + (Pnt2.Z - Pnt1.Z) * Frc)
        End Function

        ''' <summary>Removes repeated points in place, keeping the first of each (in plan when Use3D is False).</summary>
        <Extension()> Public Sub PurgeDups(ByVal PntLst As List(Of Point3d), ByVal Use3D As Boolean)
            Dim Seen As New HashSet(Of Point3d)
            Dim Kept As List(Of Point3d) = PntLst.Where(Function(p) Seen.Add(If(Use3D, p, New Point3d(p.X, p.Y, 0)))).ToList()
            PntLst.Clear() : PntLst.AddRange(Kept)
        End Sub

        Public Function Reversed(ByVal PntLst As List(Of Point3d)) As List(Of Point3d)
            Dim RevLst As New List(Of Point3d)(PntLst)
            RevLst.Reverse()
            Return RevLst
        End Function

        ''' <summary>The point scaled about BasPnt by the X, Y and Z factors.</summary>
        Public Function ScaleBy(ByVal Pnt As Point3d, ByVal BasPnt As Point3d, ByVal Scl As Scale3d) As Point3d
            Return New Point3d(BasPnt.X + (Pnt.X - BasPnt.X) * Scl.X, BasPnt.Y + (Pnt.Y - BasPnt.Y) * Scl.Y, BasPnt.Z + (Pnt.Z - BasPnt.Z) * Scl.Z)
        End Function

        ''' <summary>Sets the point's Z (the variable itself is changed).</summary>
        <Extension()> Public Sub SetElevAbsolute(ByRef Pnt As Point3d, ByVal Elv As Double)
            Pnt = New Point3d(Pnt.X, Pnt.Y, Elv)
        End Sub

        <Extension()> Public Function To2D(ByVal Pnt As Point3d) As Point2d
            Return New Point2d(Pnt.X, Pnt.Y)
        End Function

        <Extension()> Public Function To2D(ByVal PntLst As List(Of Point3d)) As List(Of Point2d)
            Return PntLst.Select(Function(p) New Point2d(p.X, p.Y)).ToList()
        End Function

        <Extension()> Public Function To2D(ByVal PntCol As Point3dCollection) As Point2dCollection
            Dim NewCol As New Point2dCollection
            For Each Pnt As Point3d In PntCol : NewCol.Add(New Point2d(Pnt.X, Pnt.Y)) : Next
            Return NewCol
        End Function

        <Extension()> Public Function ToCollection(ByVal PntLst As List(Of Point3d)) As Point3dCollection
            Return New Point3dCollection(PntLst.ToArray())
        End Function

        Public Function ToList(ByVal PntCol As Point2dCollection) As List(Of Point2d)
            Return PntCol.Cast(Of Point2d)().ToList()
        End Function

        ''' <summary>A new lightweight polyline (at the first point's Z) for flat points, else a 3D polyline.</summary>
        Public Function ToPolyline(ByVal PntLst As List(Of Point3d)) As Entity
            If Not IsFlat(PntLst, -1) Then Return New Polyline3d(Poly3dType.SimplePoly, ToCollection(PntLst), False)
            Dim NewPly As New Polyline(PntLst.Count)
            For i As Integer = 0 To PntLst.Count - 1 : NewPly.AddVertexAt(i, To2D(PntLst(i)), 0, 0, 0) : Next
            If PntLst.Count > 0 Then NewPly.Elevation = PntLst(0).Z
            Return NewPly
        End Function

        ''' <summary>"X,Y" with each coordinate formatted by Fmt (an empty Fmt uses the default).</summary>
        Public Function ToStringXY(ByVal Pnt As Point3d, ByVal Fmt As String) As String
            Return Pnt.X.ToString(Fmt) & "," & Pnt.Y.ToString(Fmt)
        End Function

        Public Function ToStringXYZ(ByVal Pnt As Point3d, ByVal Fmt As String) As String
            Return ToStringXY(Pnt, Fmt) & "," & Pnt.Z.ToString(Fmt)
        End Function

        ''' <summary>Side of the line Seg1-Seg2 (in plan) the point lies on: 1 left, -1 right, 0 on the line.</summary>
        Public Function WhichSide(ByVal Pnt As Point3d, ByVal Seg1 As Point3d, ByVal Seg2 As Point3d) As Integer
            Dim Crs As Double = (Seg2.X - Seg1.X) * (Pnt.Y - Seg1.Y) - (Seg2.Y - Seg1.Y) * (Pnt.X - Seg1.X)
            Return If(Math.Abs(Crs) <= FuzzTol, 0, Math.Sign(Crs))
        End Function

    End Module

End Namespace
