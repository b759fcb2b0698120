Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' The hatch commands (HatBufOfs, HatPatGen, HatResBnd, HatSetCur), the transparent point commands (QTR, DO2, PFV)
' and the path options (PthBrkOpt, PthClsOpt, PthCnvTyp, PthChgOrg, PthDatOut) behind the licence.
Public Class HatchPathTests

    Public Sub New()
        Fresh()
    End Sub

    Private Shared Function P(x As Double, y As Double, Optional z As Double = 0) As Point3d
        Return New Point3d(x, y, z)
    End Function

    ''' <summary>
    ''' Vertices are added in order with zero bulge and widths, so every segment is straight.
    ''' </summary>
    Private Shared Function Pline(closed As Boolean, ParamArray pts As Point2d()) As Polyline
        Dim pl As New Polyline With {.Closed = closed}
        For i = 0 To pts.Length - 1 : pl.AddVertexAt(i, pts(i), 0, 0, 0) : Next
        Return pl
    End Function

    Private Shared Function Q(x As Double, y As Double) As Point2d
        Return New Point2d(x, y)
    End Function

    Private Shared Function Vertices(pl As Polyline) As Point3d()
        Return Enumerable.Range(0, pl.NumberOfVertices).Select(Function(i) pl.GetPoint3dAt(i)).ToArray
    End Function

    Private Shared Function Near(a As Point3d, b As Point3d) As Boolean
        ' Points within 0.0001 count as equal, close enough for values printed with four decimals
        ' such as 7.0711.
        Return a.DistanceTo(b) < 0.0001
    End Function

    Private Shared Function LastPoint() As Point3d
        ' Commands that produce a point are checked through LASTPOINT.
        Return CType(Application.GetSystemVariable("LASTPOINT"), Point3d)
    End Function

    ' A hatch over the given closed polyline.
    Private Shared Function HatchOver(pl As Polyline, pattern As String) As String
        ' The polyline is added first, because appending a loop by ObjectIds needs a boundary
        ' already in the drawing. The scale of 2 and angle of π/4 are what HatSetCur later
        ' reports.
        Add(pl)
        Dim hat As New Hatch With {.PatternScale = 2, .PatternAngle = Math.PI / 4}
        hat.SetHatchPattern(HatchPatternType.PreDefined, pattern)
        hat.AppendLoop(HatchLoopTypes.Outermost, New ObjectIdCollection({pl.ObjectId}))
        Return Add(hat)(0)
    End Function

    <Fact>
    Public Sub HatBufOfs_OpenLineGetsOneOutlineBothSides_ClosedCircleARing()
        Dim h = Add(New Line(P(0, 0), P(10, 0)), New Circle(P(50, 0), Vector3d.ZAxis, 5))
        ' Worked example: at distance 2, the line (0,0)-(10,0) becomes a closed outline 2 above
        ' and 2 below it. The radius-5 circle gets circles of 3 and 7 forming a ring, and the
        ' original circle stays.
        Assert.Contains("2 Buffer(s) Hatched", Run("HatBufOfs", "2", h(0) & " " & h(1)))
        Assert.Equal({P(0, 2), P(10, 2), P(10, -2), P(0, -2)}, Vertices(All(Of Polyline)().Single))
        Assert.True(All(Of Polyline)().Single.Closed)
        Assert.Equal({3.0, 5, 7}, All(Of Circle)().Select(Function(c) c.Radius).OrderBy(Function(r) r))
        Dim hats = All(Of Hatch)()
        ' The outline's hatch has one loop and the ring's has two. The pattern is ANSI31, and the
        ' distance is kept in the settings.
        Assert.Equal({1, 2}, hats.Select(Function(x) x.NumberOfLoops))
        Assert.Equal("ANSI31", hats(0).PatternName)
        Assert.Equal(2.0, Reg("HatBufOfs", "BufDis"))
    End Sub

    <Fact>
    Public Sub HatPatGen_WritesOneFamilyPerLine_DashAndGapFromTheTile()
        Dim pat = Path.Combine(Path.GetTempPath(), "pth1-TILE.pat")
        ' The last line's slope (root 2) never meets a tile corner again.
        Add(New Line(P(0, 0), P(0.5, 0)), New Line(P(1, 1), P(0, 0)), New Line(P(0, 0), P(0.3, 0.3 * Math.Sqrt(2))))
        ' The tile runs from 0,0 to 1,1. The horizontal line gives angle 0 at origin 0,0,
        ' repeating 1 unit up, with dash 0.5 and gap 0.5 filling the tile width. The diagonal
        ' gives angle 45 with offset 0.7071,0.7071 and no dashes. The header still counts all
        ' three picked lines.
        Assert.Contains("(2 line(s), 1 skipped)", Run("HatPatGen", "TILE", "0,0", "1,1", "ALL", pat))
        Assert.Equal({"*TILE, made from 3 line(s)", "0,0,0,0,1,0.5,-0.5", "45,0,0,0.70710678,0.70710678"}, File.ReadAllLines(pat))
    End Sub

    <Fact>
    Public Sub HatResBnd_AddsAClosedPolylineAlongTheLoop()
        Dim hat = HatchOver(Pline(True, Q(0, 0), Q(4, 0), Q(4, 3)), "NET")
        ' pl(1) is the restored polyline: closed, with the three corners of the loop.
        Assert.Contains("1 Boundary(s) Restored", Run("HatResBnd", hat))
        Dim pl = All(Of Polyline)()
        Assert.Equal(2, pl.Count)
        Assert.True(pl(1).Closed)
        Assert.Equal({P(0, 0), P(4, 0), P(4, 3)}, Vertices(pl(1)))
    End Sub

    <Fact>
    Public Sub HatSetCur_MakesThePickedHatchsPatternCurrent()
        Dim hat = HatchOver(Pline(True, Q(0, 0), Q(4, 0), Q(4, 3)), "NET")
        ' The angle is reported in degrees, while HPANG keeps π/4 in radians.
        Assert.Contains("Current Hatch: NET, Scale 2, Angle 45", Run("HatSetCur", hat))
        Assert.Equal({"NET", "2", CStr(Math.PI / 4)}, {"HPNAME", "HPSCALE", "HPANG"}.Select(Function(v) CStr(Application.GetSystemVariable(v))))
    End Sub

    <Fact>
    Public Sub QTR_QuarterPointNearestThePickBecomesTheLastPoint()
        Dim h = Add(New Arc With {.Center = P(0, 0), .Radius = 10, .StartAngle = 0, .EndAngle = Math.PI})
        ' Worked example: the arc is a half circle, 0° to 180°, of radius 10. The pick 6,8 lies at
        ' about 53°, nearest 45°, giving 10·cos45° = 7.0711 on both axes. The pick 9,1 lies near
        ' 0°, giving 10,0.
        Assert.Contains("Quarter Point: 7.0711,7.0711,0.0000", Run("QTR", h(0) & " 6,8"))
        Assert.True(Near(P(7.0711, 7.0711), LastPoint))
        Run("QTR", h(0) & " 9,1")
        Assert.True(Near(P(10, 0), LastPoint))
    End Sub

    <Fact>
    Public Sub DO2_StationAndOffset_RightPositive_BeyondTheEndRefused()
        Dim h = Add(Pline(False, Q(0, 0), Q(10, 0), Q(10, 10)))
        ' Worked example: station 4 on the first leg is (4,0), heading +x, and right of that is
        ' -y, so offset 2 gives (4,-2). Station 15 is 5 up the second leg at (10,5), heading +y; a
        ' negative offset goes left, to (7,5).
        Run("DO2", h(0), "4", "2")
        Assert.True(Near(P(4, -2), LastPoint))
        Run("DO2", h(0), "15", "-3")
        Assert.True(Near(P(7, 5), LastPoint))
        ' The path is 10 + 10 = 20 long, so station 25 is refused.
        Assert.Contains("Station Beyond Path Length 20", Run("DO2", h(0), "25"))
    End Sub

    <Fact>
    Public Sub PFV_StepsThroughTheVertices_PreviousWrapsToTheLast()
        Dim h = Add(Pline(False, Q(0, 0), Q(10, 0), Q(10, 10)))
        ' The path starts at vertex 1. Next moves to 2, and the empty reply moves again, to vertex
        ' 3 at (10,10). In the second run, Previous from vertex 1 wraps to 3 and the next Previous
        ' gives 2, at (10,0).
        Dim out = Run("PFV", h(0), "Next", "", "Exit")
        Assert.Contains("Vertex 3 of 3: 10.0000,10.0000", out)
        Assert.True(Near(P(10, 10), LastPoint))
        Run("PFV", h(0), "Previous", "Previous", "Exit")
        Assert.True(Near(P(10, 0), LastPoint))
    End Sub

    <Fact>
    Public Sub PthBrkOpt_AtAPoint_OrAtEveryInnerVertex()
        Dim h = Add(New Line(P(0, 0), P(10, 0)), Pline(False, Q(0, 5), Q(5, 5), Q(5, 10), Q(0, 10)))
        ' The pick 4,1 lies off the line and breaks it at x 4, giving pieces of 4 and 6. In
        ' Vertices mode the four-vertex polyline breaks at its two inner vertices into 3 pieces.
        Assert.Contains("Broken into 2 Piece(s)", Run("PthBrkOpt", "Point", h(0), "4,1"))
        Assert.Equal({4.0, 6}, All(Of Line)().Select(Function(l) l.Length).OrderBy(Function(l) l))
        Run("PthBrkOpt", "Vertices", h(1))
        Assert.Equal(3, All(Of Polyline)().Count)
        ' The last option is kept in the settings under the command's name.
        Assert.Equal("Vertices", Reg("PthBrkOpt", "PthOpt"))
    End Sub

    <Fact>
    Public Sub PthClsOpt_FlagDropsTheRepeatedEnd_VertexRepeatsTheStart()
        Dim h = Add(Pline(False, Q(0, 0), Q(10, 0), Q(10, 10), Q(0, 0)), Pline(True, Q(0, 0), Q(5, 0), Q(5, 5)))
        ' Flag closes the path and drops the last vertex, which repeats the first. Vertex opens
        ' the closed triangle and adds its start again as a fourth vertex.
        Assert.Contains("1 Path(s) Closed by Flag", Run("PthClsOpt", "Flag", h(0)))
        Dim pls = All(Of Polyline)()
        Assert.True(pls(0).Closed)
        Assert.Equal({P(0, 0), P(10, 0), P(10, 10)}, Vertices(pls(0)))
        Run("PthClsOpt", "Vertex", h(1))
        pls = All(Of Polyline)()
        Assert.False(pls(1).Closed)
        Assert.Equal({P(0, 0), P(5, 0), P(5, 5), P(0, 0)}, Vertices(pls(1)))
        ' Station 17.0711 is 5 + 5 + √50, the closing leg of 7.0711.
        Assert.Contains("4,0.0000,0.0000,0.0000,0,17.0711", Run("PthDatOut", h(1), "Screen"))
    End Sub

    <Fact>
    Public Sub PthCnvTyp_RedrawsAsTheOtherType_SameTypeLeftAlone()
        Dim h = Add(Pline(False, Q(0, 0), Q(10, 0), Q(10, 10)))
        ' The Polyline is replaced by a Polyline2d with the same vertices. The handle is later
        ' typed in hex to select it.
        Assert.Contains("1 Path(s) Converted to Heavy", Run("PthCnvTyp", "Heavy", h(0)))
        Assert.Empty(All(Of Polyline)())
        Dim p2 = All(Of Polyline2d)().Single
        Using tr = Db.TransactionManager.StartTransaction()
            Assert.Equal({P(0, 0), P(10, 0), P(10, 10)}, p2.Cast(Of ObjectId).Select(Function(v) CType(tr.GetObject(v, OpenMode.ForRead), Vertex2d).Position))
        End Using
        ' A path already of the chosen type is not counted; choosing 3d then turns it into a
        ' Polyline3d.
        Assert.Contains("0 Path(s) Converted", Run("PthCnvTyp", "Heavy", p2.Handle.Value.ToString("X")))
        Run("PthCnvTyp", "3d", p2.Handle.Value.ToString("X"))
        Assert.Single(All(Of Polyline3d)())
    End Sub

    <Fact>
    Public Sub PthChgOrg_NearestVertexStarts_OpenPathRefused()
        Dim h = Add(Pline(True, Q(0, 0), Q(10, 0), Q(10, 10), Q(0, 10)), Pline(False, Q(0, 0), Q(1, 1)))
        ' The pick 9,9 is nearest the vertex (10,10), index 2. The vertices are rotated to start
        ' there, keeping their order.
        Assert.Contains("Origin Set at 10.0000,10.0000", Run("PthChgOrg", h(0), "9,9"))
        Assert.Equal({P(10, 10), P(0, 10), P(0, 0), P(10, 0)}, Vertices(All(Of Polyline)()(0)))
        Assert.Contains("Path Is Not Closed", Run("PthChgOrg", h(1), "1,1"))
    End Sub

    <Fact>
    Public Sub PthDatOut_VerticesWithStationsToAFile_OrTheScreen()
        Dim csv = Path.Combine(Path.GetTempPath(), "pth1-data.csv")
        Dim h = Add(Pline(False, Q(0, 0), Q(3, 4), Q(3, 10)))
        Run("PthDatOut", h(0), "File", csv)
        ' Stations accumulate segment lengths: 0, then 5 for the 3-4-5 leg, then 5 + 6 = 11.
        Assert.Equal({"No,X,Y,Z,Bulge,Station", "1,0.0000,0.0000,0.0000,0,0.0000", "2,3.0000,4.0000,0.0000,0,5.0000", "3,3.0000,10.0000,0.0000,0,11.0000"},
                     File.ReadAllLines(csv))
        Assert.Contains("3,3.0000,10.0000,0.0000,0,11.0000", Run("PthDatOut", h(0), "Screen"))
    End Sub

    <Fact>
    Public Sub Mistakes_EmptyNameEmptySelectionCancelAndWrongObject_ChangeNothing()
        Dim h = Add(New Line(P(0, 0), P(10, 0)))
        ' Each mistake is reported or ends quietly. The drawing keeps only its line, and HPNAME
        ' stays ANSI31.
        Assert.Contains("No Pattern Name Given", Run("HatPatGen", ""))
        Run("HatBufOfs", "2", "")
        Run("HatBufOfs", "*Cancel*")
        Assert.Empty(All(Of Hatch)())
        Assert.Contains("Not a Hatch", Run("HatSetCur", h(0), "*Cancel*"))
        Assert.Equal("ANSI31", Application.GetSystemVariable("HPNAME"))
        Assert.Contains("Select Only Polylines", Run("PthChgOrg", h(0), "*Cancel*"))
        Run("PthBrkOpt", "Point", h(0), "*Cancel*")
        Assert.Single(All(Of Line)())
    End Sub

End Class
