Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' The Drawing commands (DrwArcCmp ... DrwLabXyz, DrwGrdGen) run behind the licence on drawings made here.
Public Class DrawTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from Fresh and no drawing
    ''' state carries over from another test.
    ''' </summary>
    Public Sub New()
        Fresh()
    End Sub

    Private Shared Function P(x As Double, y As Double, Optional z As Double = 0) As Point3d
        Return New Point3d(x, y, z)
    End Function

    ''' <summary>
    ''' Gives the MText contents in the order All returns them; the label tests compare this order
    ''' directly.
    ''' </summary>
    Private Shared Function Texts() As List(Of String)
        Return All(Of MText)().Select(Function(m) m.Contents).ToList
    End Function

    <Fact>
    Public Sub DrwArcCmp_AddsTheRestOfTheCircle()
        ' Gives a quarter arc of radius 5 about 1,2, from 0 to 90 degrees, so the complement that
        ' is added must run from PI/2 back round to 0.
        Dim h = Add(New Arc With {.Center = P(1, 2), .Radius = 5, .StartAngle = 0, .EndAngle = Math.PI / 2})
        Run("DrwArcCmp", h(0))
        Dim arcs = All(Of Arc)()
        Assert.Equal(2, arcs.Count)
        ' The source arc must keep its start angle of 0; the added arc is the second one and
        ' shares the centre and radius.
        Assert.Equal(0, arcs(0).StartAngle)
        Assert.Equal({Math.PI / 2, 0, 5}, {arcs(1).StartAngle, arcs(1).EndAngle, arcs(1).Radius})
        Assert.Equal(P(1, 2), arcs(1).Center)
    End Sub

    <Fact>
    Public Sub DrwBezSpl_TakesTheHandlesInBezierOrder()
        ' The four picks are start, first handle, end and second handle, so the spline must take
        ' the third pick as its last control point and the fourth as its third.
        Run("DrwBezSpl", "0,0", "2,2", "10,0", "8,2")
        Dim spl = All(Of Spline)().Single
        Assert.Equal({P(0, 0), P(2, 2), P(8, 2), P(10, 0)}, Enumerable.Range(0, spl.NumControlPoints).Select(Function(i) spl.GetControlPointAt(i)))
    End Sub

    <Fact>
    Public Sub DrwBndBox_BoxAtTheLowestZ_CubeOverTheExtents_ChoiceRemembered()
        ' A 3D line from 0,0,1 to 10,5,4, so the lowest Z is 1 and the extents span 10 by 5 by 3.
        Dim h = Add(New Line(P(0, 0, 1), P(10, 5, 4)))
        Run("DrwBndBox", h(0), "Box")
        Dim box = All(Of Polyline)().Single
        Assert.True(box.Closed)
        ' The box polyline lies flat at the lowest Z, with its corners in the order 0,0 then 0,5
        ' then 10,5 then 10,0.
        Assert.Equal(1, box.Elevation)
        Assert.Equal({P(0, 0, 1), P(0, 5, 1), P(10, 5, 1), P(10, 0, 1)}, Enumerable.Range(0, 4).Select(Function(i) box.GetPoint3dAt(i)))
        Run("DrwBndBox", h(0), "Cube")
        Dim ext = All(Of Solid3d)().Single.GeometricExtents
        Assert.Equal({P(0, 0, 1), P(10, 5, 4)}, {ext.MinPoint, ext.MaxPoint})
        ' After the Cube run there is still a single polyline and no Region, so the cube option
        ' adds only the solid.
        Assert.Single(All(Of Polyline)())
        Assert.Empty(All(Of Region)())
        ' With the prompt cancelled, the default shown in angle brackets must be the last choice
        ' made, Cube.
        Assert.Contains("<Cube>", Run("DrwBndBox", h(0), "*Cancel*"))
    End Sub

    <Fact>
    Public Sub DrwBndCpt_PointsAtEachExtentsCentre_WithTheSourceProperties()
        ' Uses a circle about 20,20 with colour 3 and a 0,0 to 4,6 line, so the centres are 20,20
        ' and 2,3; only the first point is checked for the copied colour.
        Dim h = Add(New Circle(P(20, 20), Vector3d.ZAxis, 2) With {.ColorIndex = 3}, New Line(P(0, 0), P(4, 6)))
        Run("DrwBndCpt", h(0) & " " & h(1))
        Assert.Equal({P(20, 20), P(2, 3)}, All(Of DBPoint)().Select(Function(d) d.Position))
        Assert.Equal(3, All(Of DBPoint)()(0).ColorIndex)
    End Sub

    <Fact>
    Public Sub DrwConCir_RadiiGrowByTheStep()
        ' Centre 1,1 with the answers 5, 3 and 2 gives the radii 5, 7 and 9, all about the same
        ' centre.
        Run("DrwConCir", "1,1", "5", "3", "2")
        Assert.Equal({5.0, 7, 9}, All(Of Circle)().Select(Function(c) c.Radius))
        Assert.All(All(Of Circle)(), Sub(c) Assert.Equal(P(1, 1), c.Center))
    End Sub

    <Fact>
    Public Sub DrwLabAzd_AzimuthAboveAndLengthBelow_ReadFromTheFarEnd()
        ' A 6,8 line is 10 long; read from the far end 6,8 back to 0,0, the azimuth from north is
        ' 180 plus 36.87 degrees, which is 216°52'12".
        Dim h = Add(New Line(P(0, 0), P(6, 8)))
        Run("DrwLabAzd", h(0) & " 1.5,2")
        Assert.Equal({"216°52'12""", "10.0000"}, Texts())
        Dim m = All(Of MText)()
        ' The text rotation is the direction from the far end, Atan2(-8,-6), brought into the 0 to
        ' 2PI range by adding 2PI.
        Assert.Equal(Math.Atan2(-8, -6) + 2 * Math.PI, m(0).Rotation, 9)
        ' The azimuth text sits 0.875 from the midpoint 3,4 along the unit normal 0.8,-0.6 of the
        ' line, giving 3.7 and 3.475.
        Assert.Equal(3 + 0.875 * 0.8, m(0).Location.X, 9)
        Assert.Equal(4 - 0.875 * 0.6, m(0).Location.Y, 9)
    End Sub

    <Fact>
    Public Sub DrwLabBds_BearingInsteadOfAzimuth()
        Dim h = Add(New Line(P(0, 0), P(6, 8)))
        Run("DrwLabBds", h(0) & " 1.5,2")
        ' The same far-end direction written as a quadrant bearing: 36°52'12" from south toward
        ' west.
        Assert.Equal({"S36°52'12""W", "10.0000"}, Texts())
    End Sub

    <Fact>
    Public Sub DrwLabCrd_NorthingOverEasting()
        Run("DrwLabCrd", "3.25,4", "6,8")
        Dim d = All(Of OrdinateDimension)().Single
        ' \P is the MText paragraph break, so the northing 4 goes on the first line and the
        ' easting 3.25 on the second, each with four decimals.
        Assert.Equal("N:4.0000\PE:3.2500", d.DimensionText)
        Assert.Equal({P(3.25, 4), P(6, 8)}, {d.DefiningPoint, d.LeaderEndPoint})
    End Sub

    <Fact>
    Public Sub DrwLabDis_TextOnlyOverThePickedPolylineSegment()
        Dim pl As New Polyline
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(10, 0), 0, 0, 0)
        pl.AddVertexAt(2, New Point2d(10, 4), 0, 0, 0)
        Dim h = Add(pl)
        ' The pick 10,3 lies on the second segment, from 10,0 to 10,4, so only that segment is
        ' dimensioned.
        Run("DrwLabDis", h(0) & " 10,3")
        Dim d = All(Of AlignedDimension)().Single
        ' The dimension points come out reversed, 10,4 then 10,0, relative to the vertex order.
        Assert.Equal({P(10, 4), P(10, 0)}, {d.XLine1Point, d.XLine2Point})
        ' Both dimension lines and both extension lines are suppressed, so only the measured text
        ' "<>" is left over the segment.
        Assert.True(d.Dimsd1 AndAlso d.Dimsd2 AndAlso d.Dimse1 AndAlso d.Dimse2)
        Assert.Equal("<>", d.DimensionText)
    End Sub

    <Fact>
    Public Sub DrwLabDso_OnlyNodalObjectsAreLabelled()
        ' The line is the base that is picked; the point at 4,3 is labelled, and the circle is not
        ' labelled even though ALL selects it.
        Dim h = Add(New Line(P(0, 0), P(10, 0)), New DBPoint(P(4, 3)), New Circle(P(7, 7), Vector3d.ZAxis, 1))
        Run("DrwLabDso", h(0), "ALL")
        Dim d = All(Of AlignedDimension)().Single
        ' D is the station along the line, 4 from its start at 0,0; O is the offset, left as the
        ' measured "<>" from 4,3 down to its foot 4,0.
        Assert.Equal("D:4.000\PO:<>", d.DimensionText)
        Assert.Equal({P(4, 3), P(4, 0)}, {d.XLine1Point, d.XLine2Point})
        ' Only the extension lines are suppressed here; the dimension line stays to show the
        ' offset.
        Assert.True(d.Dimse1 AndAlso d.Dimse2)
    End Sub

    <Fact>
    Public Sub DrwLabDsp_StationAlongEachCurve_OthersNamed()
        Dim h = Add(New Line(P(2, 0), P(12, 0)), New DBPoint(P(1, 1)))
        ' The pick 7,-3 comes first and then the objects; the station on the 2,0 to 12,0 line is 7
        ' minus 2, which is 5.
        Dim out = Run("DrwLabDsp", "7,-3", h(0) & " " & h(1))
        Dim d = All(Of AlignedDimension)().Single
        Assert.Equal("D:5.000\PO:<>", d.DimensionText)
        Assert.Equal({P(7, -3), P(7, 0)}, {d.XLine1Point, d.XLine2Point})
        ' The DBPoint is not a curve, so it gets no station and is named in the output instead.
        Assert.Contains("Not Linear !!!", out)
    End Sub

    <Fact>
    Public Sub DrwLabPrp_FieldLabelOfTheChosenProperty_ChoiceRemembered()
        Dim h = Add(New Line(P(0, 0), P(3, 4)))
        ' Choice 2 is Length; the 3,4 line is 5 long, so the field evaluates to "5" at the pick
        ' 9,9; the final empty answer ends the command.
        Dim out = Run("DrwLabPrp", "2", h(0), "9,9", "")
        Assert.Contains("2. Length", out)
        Dim m = All(Of MText)().Single
        Assert.True(m.HasFields)
        Assert.Equal("5", m.Text)
        Assert.Equal(P(9, 9), m.Location)
        ' A cancelled prompt shows the last choice, 2, as its default.
        Assert.Contains("<2>", Run("DrwLabPrp", "*Cancel*"))
        ' An out-of-range choice must end without an unhandled exception.
        Assert.DoesNotContain("Unhandled exception", Run("DrwLabPrp", "99"))
        ' Templates are kept in the registry with the literal OBJECTID placeholder where the
        ' object id goes.
        Assert.Equal("%<\AcObjProp Object(%<\_ObjId OBJECTID>%).Area>%", Reg("AppFldLst", "Area"))
    End Sub

    <Fact>
    Public Sub DrwLabPrp_AddEdit_KeepsTheTemplateWithThePlaceholder()
        ' Choice 0 opens an editor form; this answer types a template holding a concrete object id
        ' and confirms it.
        Answer = Function(f)
                     Find(f, Function(c) TypeOf c Is TextBox).Text = "%<\AcObjProp Object(%<\_ObjId 2171>%).Radius \f ""%lu2"">%"
                     Press(f, "OK")
                     Return True
                 End Function
        Run("DrwLabPrp", "0")
        ' The concrete id 2171 typed in is stored back as the OBJECTID placeholder, under the name
        ' of the property.
        Assert.Equal("%<\AcObjProp Object(%<\_ObjId OBJECTID>%).Radius \f ""%lu2"">%", Reg("AppFldLst", "Radius"))
        ' The new Radius entry is numbered 3 in the list that the next run shows.
        Assert.Contains("3. Radius", Run("DrwLabPrp", "*Cancel*"))
    End Sub

    <Fact>
    Public Sub DrwLabXyz_ThreeOrdinates_ElevationByDefault()
        ' Each run names its option first and then gives the point and the leader end; the second
        ' point has no Z.
        Run("DrwLabXyz", "3dimensions", "3,4,5", "6,8")
        Run("DrwLabXyz", "Elevation", "1,2,7.5", "6,8")
        Assert.Equal({"X:3.0000  Y:4.0000  Z:5.0000", "Z:7.5000"}, All(Of OrdinateDimension)().Select(Function(d) d.DimensionText))
        ' The last option used, Elevation, is stored as the default.
        Assert.Equal("Elevation", Reg("DrwLabXyz", "PriOpt"))
    End Sub

    <Fact>
    Public Sub DrwGrdGen_LinesOnWholeMultiples_OnTheLayer_FieldsKept()
        ' The answer ignores any form but the grid dialog; clicking PntSel starts the corner
        ' picks, which the Run answers 35,25 and 5,5 then supply.
        Answer = Function(f)
                     If f.GetType IsNot GetType(ToolPac.DrawGridGen) Then Return False
                     Dim fld = Sub(n As String, v As String) Find(f, Function(c) c.Name = n).Text = v
                     CType(Find(f, Function(c) c.Name = "PntSel"), Button).PerformClick()
                     fld("SpcHor", "10") : fld("SpcVer", "10") : fld("GrdLay", "Grid")
                     Press(f, "OK")
                     Return True
                 End Function
        ' The corners are given high first; lines fall only on whole multiples of 10 inside 5..35
        ' by 5..25, so x is 10, 20, 30 and y is 10, 20, each spanning the full other range.
        Run("DrwGrdGen", "35,25", "5,5")
        Dim lines = All(Of Line)()
        Assert.Equal({"10,5-10,25", "20,5-20,25", "30,5-30,25", "5,10-35,10", "5,20-35,20"},
                     lines.Select(Function(l) $"{l.StartPoint.X},{l.StartPoint.Y}-{l.EndPoint.X},{l.EndPoint.Y}"))
        Assert.All(lines, Sub(l) Assert.Equal("Grid", l.Layer))
        ' The larger X, 35, is stored as the horizontal end even though it was picked first.
        Assert.Equal("35", Reg("DrwGrdGen", "EndHor"))
        ' Cancel draws nothing; the fields come back as they were left
        Answer = Function(f)
                     If f.GetType IsNot GetType(ToolPac.DrawGridGen) Then Return False
                     ' The fields reopen with the stored values, the lower corner's Y 5 and the
                     ' layer Grid.
                     Assert.Equal("5", Find(f, Function(c) c.Name = "BegVer").Text)
                     Assert.Equal("Grid", Find(f, Function(c) c.Name = "GrdLay").Text)
                     Press(f, "Cancel")
                     Return True
                 End Function
        Run("DrwGrdGen")
        ' The Cancel run must leave the five lines of the first run and no more.
        Assert.Equal(5, All(Of Line)().Count)
    End Sub

    <Fact>
    Public Sub Mistakes_WrongPick_EmptySelection_CancelledPrompt_ZeroSpacing()
        Dim h = Add(New Line(P(0, 0), P(10, 0)))
        ' DrwArcCmp refuses a line and reports the selection error; a cancelled repick then ends
        ' it.
        Assert.Contains("DS> Selection Error !", Run("DrwArcCmp", h(0), "*Cancel*"))
        Run("DrwBndBox", "")
        Run("DrwConCir", "0,0", "*Cancel*")
        ' The same answers as the rings above, with a 0 where the 3 stood, must draw nothing.
        Run("DrwConCir", "0,0", "2", "0", "1")
        Run("DrwLabCrd", "1,1", "*Cancel*")
        ' None of these runs may add anything, so only the line made above remains.
        Assert.Single(All(Of Entity)())
        ' a zero spacing keeps the dialog open with a warning; nothing is drawn
        Dim calls = 0
        ' The answer is called repeatedly while the grid dialog is up; calls counts those calls so
        ' the first one can set up the zero spacing.
        Answer = Function(f)
                     If f.GetType IsNot GetType(ToolPac.DrawGridGen) Then Return False
                     calls += 1
                     If calls = 1 Then
                         Find(f, Function(c) c.Name = "SpcHor").Text = "0"
                         ' OK is posted with BeginInvoke so it is pressed from the dialog's own
                         ' message loop after this answer returns, which lets the warning box open
                         ' and be answered.
                         f.BeginInvoke(Sub() Press(f, "OK"))
                     ElseIf Seen.Any(Function(s) s.Contains("Check Corners")) AndAlso Not Application.OpenForms.Cast(Of Form).Any(Function(o) o IsNot f AndAlso o.Modal AndAlso o.Visible) Then
                         Press(f, "Cancel")
                     End If
                     Return True
                 End Function
        Run("DrwGrdGen")
        Assert.Contains(Seen, Function(s) s.Contains("Check Corners, Spacing and Layer!"))
        ' The zero-spacing attempt must draw no lines, leaving the original single line.
        Assert.Single(All(Of Entity)())
    End Sub

End Class
