Imports System.IO
Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>Mesh file types, plan triangulation and triangle/segment list helpers.</summary>
Public Module MeshSupport

    ''' <summary>A triangle of a mesh file: three 0-based indices into its points and a material name ("EMPTY" for none).</summary>
    Public Class MesTriangle
        Public Property Id1 As Integer
        Public Property Id2 As Integer
        Public Property Id3 As Integer
        Public Property Mat As String = "EMPTY"
    End Class

    ''' <summary>Readable mesh files: extension (no dot) and description.</summary>
    Public ReadOnly MesImportFilters As New Dictionary(Of String, String) From {
        {"geo", "EnSight Gold Geometry"}, {"stl", "Stereolithography"}, {"obj", "Wavefront Object"}}

    ''' <summary>Writable mesh files, in the order of MeshFile.Export's format numbers 0, 1, 2.</summary>
    Public ReadOnly MesExportFilters As New Dictionary(Of String, String) From {
        {"geo", "EnSight Gold Geometry"}, {"stl", "Stereolithography"}, {"obj", "Wavefront Object"}}

    ''' <summary>The MeshFile.Export format number for a file name, by its extension (EnSight, 0, when unknown).</summary>
    Public Function MesOutputOption(ByVal FilNam As String) As Integer
        Dim FilExt As String = Path.GetExtension(FilNam).TrimStart("."c).ToLowerInvariant()
        Return Math.Max(0, MesExportFilters.Keys.ToList().IndexOf(FilExt))
    End Function

    ''' <summary>
    ''' Delaunay triangulation of the points in plan (incremental, sweeping by X). Points sharing a
    ''' plan position are used once (the first). The triangles hold the given Point3d values and
    ''' run clockwise in plan when ClockWise, else counter-clockwise.
    ''' </summary>
    Public Function Triangulate(ByVal PntLst As List(Of Point3d), ByVal ClockWise As Boolean) As List(Of Triangle)
        Dim Seen As New HashSet(Of Tuple(Of Double, Double))
        Dim Pts As List(Of Point3d) = PntLst.Where(Function(p) Seen.Add(Tuple.Create(p.X, p.Y))).OrderBy(Function(p) p.X).ToList()
        Dim Cnt As Integer = Pts.Count, TriLst As New List(Of Triangle)
        If Cnt < 3 Then Return TriLst
        ' Plan coordinates, with a super triangle enclosing all points as vertices Cnt to Cnt + 2.
        Dim Xs(Cnt + 2) As Double, Ys(Cnt + 2) As Double
        For i As Integer = 0 To Cnt - 1 : Xs(i) = Pts(i).X : Ys(i) = Pts(i).Y : Next
        Dim MinX As Double = Xs.Take(Cnt).Min, MaxX As Double = Xs.Take(Cnt).Max, MinY As Double = Ys.Take(Cnt).Min, MaxY As Double = Ys.Take(Cnt).Max
        Dim Big As Double = Math.Max(Math.Max(MaxX - MinX, MaxY - MinY), 1) * 20, MidX As Double = (MinX + MaxX) / 2, MidY As Double = (MinY + MaxY) / 2
        Xs(Cnt) = MidX - Big : Ys(Cnt) = MidY - Big
        Xs(Cnt + 1) = MidX : Ys(Cnt + 1) = MidY + Big
        Xs(Cnt + 2) = MidX + Big : Ys(Cnt + 2) = MidY - Big
        Dim Opn As New List(Of Integer()), Cir As New List(Of Double()), Don As New List(Of Integer())
        Dim AddTri As Action(Of Integer, Integer, Integer) =
            Sub(a, b, c)
                Dim Dnm As Double = 2 * (Xs(a) * (Ys(b) - Ys(c)) + Xs(b) * (Ys(c) - Ys(a)) + Xs(c) * (Ys(a) - Ys(b)))
                Dim Sa As Double = Xs(a) ^ 2 + Ys(a) ^ 2, Sb As Double = Xs(b) ^ 2 + Ys(b) ^ 2, Sc As Double = Xs(c) ^ 2 + Ys(c) ^ 2
                Dim Cx As Double = (Sa * (Ys(b) - Ys(c)) + Sb * (Ys(c) - Ys(a)) + Sc * (Ys(a) - Ys(b))) / Dnm
                Dim Cy As Double = (Sa * (Xs(c) - Xs(b)) + Sb * (Xs(a) - Xs(c)) + Sc * (Xs(b) - Xs(a))) / Dnm
                ' A flat (collinear) triangle gets an endless circle, so the next point removes it.
                If Dnm = 0 OrElse Double.IsInfinity(Cx) OrElse Double.IsInfinity(Cy) Then Cx = Xs(a) : Cy = Ys(a) : Dnm = Double.MaxValue Else Dnm = (Xs(a) - Cx) ^ 2 + (Ys(a) - Cy) ^ 2
                Opn.Add({a, b, c}) : Cir.Add({Cx, Cy, Dnm})
            End Sub
        AddTri(Cnt, Cnt + 1, Cnt + 2)
        For i As Integer = 0 To Cnt - 1
            Dim Edg As New Dictionary(Of Long, Integer)
            For t As Integer = Opn.Count - 1 To 0 Step -1
                Dim Dx As Double = Xs(i) - Cir(t)(0), Dst As Double = Dx ^ 2 + (Ys(i) - Cir(t)(1)) ^ 2
                Dim Drop As Boolean = Dst <= Cir(t)(2)
                If Drop Then
                    For k As Integer = 0 To 2
                        Dim A As Integer = Opn(t)(k), B As Integer = Opn(t)((k + 1) Mod 3)
                        Dim Key As Long = CLng(Math.Min(A, B)) * (Cnt + 3) + Math.Max(A, B)
                        Edg(Key) = If(Edg.ContainsKey(Key), Edg(Key), 0) + 1
                    Next
                ElseIf Dx > 0 AndAlso Dx ^ 2 > Cir(t)(2) Then
                    ' Points come by rising X, so no later point can fall in this circle.
                    Don.Add(Opn(t)) : Drop = True
                End If
                If Drop Then
                    Opn(t) = Opn(Opn.Count - 1) : Cir(t) = Cir(Cir.Count - 1)
                    Opn.RemoveAt(Opn.Count - 1) : Cir.RemoveAt(Cir.Count - 1)
                End If
            Next
            For Each Kvp As KeyValuePair(Of Long, Integer) In Edg
                If Kvp.Value = 1 Then AddTri(CInt(Kvp.Key \ (Cnt + 3)), CInt(Kvp.Key Mod (Cnt + 3)), i)
            Next
        Next
        Don.AddRange(Opn)
        For Each Idx As Integer() In Don
            If Idx.Max >= Cnt Then Continue For
            Dim NewTri As New Triangle(Pts(Idx(0)), Pts(Idx(1)), Pts(Idx(2)))
            If NewTri.Area2D = 0 Then Continue For
            If (NewTri.Area2D < 0) <> ClockWise Then NewTri = New Triangle(Pts(Idx(0)), Pts(Idx(2)), Pts(Idx(1)))
            TriLst.Add(NewTri)
        Next
        Return TriLst
    End Function

    ''' <summary>The triangles' edges, each once: all of them when AllEdg, else only those on one triangle (the outline).</summary>
    <Extension()> Public Function GetEdges(ByVal TriLst As List(Of Triangle), ByVal AllEdg As Boolean) As List(Of Segment)
        Dim EdgLst As New Dictionary(Of Tuple(Of Point3d, Point3d), Segment), ShrKey As New HashSet(Of Tuple(Of Point3d, Point3d))
        For Each Tri As Triangle In TriLst
            For k As Integer = 0 To 2
                Dim P1 As Point3d = Tri(k), P2 As Point3d = Tri((k + 1) Mod 3)
                Dim Swp As Boolean = P1.X > P2.X OrElse (P1.X = P2.X AndAlso (P1.Y > P2.Y OrElse (P1.Y = P2.Y AndAlso P1.Z > P2.Z)))
                Dim Key As Tuple(Of Point3d, Point3d) = If(Swp, Tuple.Create(P2, P1), Tuple.Create(P1, P2))
                If EdgLst.ContainsKey(Key) Then ShrKey.Add(Key) Else EdgLst.Add(Key, New Segment(P1, P2))
            Next
        Next
        Return EdgLst.Where(Function(e) AllEdg OrElse Not ShrKey.Contains(e.Key)).Select(Function(e) e.Value).ToList()
    End Function

    ''' <summary>
    ''' Joins segments that meet end to end (either way round) into point chains; a closed chain ends
    ''' on its first point. Chains come largest plan area first, so (0) is the outer outline.
    ''' </summary>
    <Extension()> Public Function JoinVectors(ByVal SegLst As List(Of Segment)) As List(Of List(Of Point3d))
        Dim ByPnt As New Dictionary(Of Point3d, List(Of Integer))
        For i As Integer = 0 To SegLst.Count - 1
            For Each Pnt As Point3d In {SegLst(i).BegPnt, SegLst(i).EndPnt}
                If Not ByPnt.ContainsKey(Pnt) Then ByPnt.Add(Pnt, New List(Of Integer))
                ByPnt(Pnt).Add(i)
            Next
        Next
        Dim Used(SegLst.Count - 1) As Boolean, Chains As New List(Of List(Of Point3d))
        For i As Integer = 0 To SegLst.Count - 1
            If Used(i) Then Continue For
            Used(i) = True
            Dim Chn As New List(Of Point3d) From {SegLst(i).BegPnt, SegLst(i).EndPnt}
            For Each AtEnd As Boolean In {True, False}
                Do While Chn(0) <> Chn(Chn.Count - 1)
                    Dim Tip As Point3d = If(AtEnd, Chn(Chn.Count - 1), Chn(0))
                    Dim Nxt As Integer = ByPnt(Tip).FindIndex(Function(j) Not Used(j))
                    If Nxt < 0 Then Exit Do
                    Nxt = ByPnt(Tip)(Nxt) : Used(Nxt) = True
                    Dim Oth As Point3d = If(SegLst(Nxt).BegPnt = Tip, SegLst(Nxt).EndPnt, SegLst(Nxt).BegPnt)
                    If AtEnd Then Chn.Add(Oth) Else Chn.Insert(0, Oth)
                Loop
            Next
            Chains.Add(Chn)
        Next
        Return Chains.OrderByDescending(Function(c) Math.Abs(Enumerable.Range(0, c.Count).Sum(Function(k) c(k).X * c((k + 1) Mod c.Count).Y - c((k + 1) Mod c.Count).X * c(k).Y))).ToList()
    End Function

    ''' <summary>Counts, areas and elevation range of the triangles, as label/value text.</summary>
    <Extension()> Public Function Statistics(ByVal TriLst As List(Of Triangle)) As Dictionary(Of String, String)
        Dim StaDic As New Dictionary(Of String, String) From {{"Triangles", TriLst.Count.ToString()}}
        If TriLst.Count = 0 Then Return StaDic
        Dim AllPts As List(Of Point3d) = TriLst.SelectMany(Function(t) {t.PointA, t.PointB, t.PointC}).ToList()
        StaDic.Add("Vertices", AllPts.Distinct().Count().ToString())
        StaDic.Add("Area 2D", TriLst.Sum(Function(t) Math.Abs(t.Area2D)).ToString("0.000"))
        StaDic.Add("Area 3D", TriLst.Sum(Function(t) t.Area3D).ToString("0.000"))
        StaDic.Add("Smallest Triangle", TriLst.Min(Function(t) t.Area3D).ToString("0.000"))
        StaDic.Add("Largest Triangle", TriLst.Max(Function(t) t.Area3D).ToString("0.000"))
        StaDic.Add("Lowest Elevation", AllPts.Min(Function(p) p.Z).ToString("0.000"))
        StaDic.Add("Highest Elevation", AllPts.Max(Function(p) p.Z).ToString("0.000"))
        Return StaDic
    End Function

End Module
