Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' The Inquiry and Profile Section commands (InqAreTwo ... InqRecLst, AU) run behind the licence on drawings made here.
Public Class InquiryTests

    Public Sub New()
        Fresh()
    End Sub

    ''' <summary>
    ''' Lw builds a polyline from flat x,y pairs: xy.Length \ 2 gives the vertex count, and each
    ''' vertex is appended at the next index with zero bulge and widths, so every segment is
    ''' straight; for example, Lw(True, 1, 1, 5, 1, 5, 7, 1, 7) is a closed 4 x 6 rectangle with
    ''' four vertices.
    ''' </summary>
    Private Shared Function Lw(closed As Boolean, ParamArray xy As Double()) As Polyline
        Dim pl As New Polyline With {.Closed = closed}
        For i = 0 To xy.Length \ 2 - 1
            pl.AddVertexAt(i, New Point2d(xy(2 * i), xy(2 * i + 1)), 0, 0, 0)
        Next
        Return pl
    End Function

    ''' <summary>
    ''' Both ends lie at z = 0, so the lines sit in the same plane as the polylines from Lw.
    ''' </summary>
    Private Shared Function Ln(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Line
        Return New Line(New Point3d(x1, y1, 0), New Point3d(x2, y2, 0))
    End Function

    <Fact>
    Public Sub InqAreTwo_RectangleBetweenCorners()
        ' Corners (5,6) and (1,3) give width 5-1 = 4, height 6-3 = 3, perimeter 2*(4+3) = 14 and
        ' area 4*3 = 12; cancelling at the second corner must print no result at all.
        Assert.Contains("DS> Width: 4.0000  Height: 3.0000  Perimeter: 14.0000  Area: 12.0000", Run("InqAreTwo", "5,6", "1,3"))
        Assert.DoesNotContain("Width", Run("InqAreTwo", "5,6", "*Cancel*"))
    End Sub

    <Fact>
    Public Sub InqDisHvs_HorizontalVerticalSlopeAndGrade()
        ' "@4,0,2" is relative to the first point, so the horizontal run is 4, the rise is 2, the
        ' slope is sqrt(16+4) = 4.4721 and the grade is 2/4 = 50%; the second pair has no
        ' horizontal run, and the grade is reported as "Vertical".
        Assert.Contains("DS> Horizontal: 4.0000  Vertical: 2.0000  Slope: 4.4721  Grade: 50.00%", Run("InqDisHvs", "0,0,0", "@4,0,2"))
        Assert.Contains("Grade: Vertical", Run("InqDisHvs", "1,1,0", "1,1,5"))
    End Sub

    <Fact>
    Public Sub InqDisCal_RunningTotalTypedAndPicked()
        ' The typed 10 starts the total and -2.5 takes it to 7.5; the picked pair 0,0 to 3,4 then
        ' adds 5, giving 12.5, and the empty answer ends the input.
        Dim out = Run("InqDisCal", "10", "-2.5", "0,0", "3,4", "")
        Assert.Contains("DS> - 2.5000 = 7.5000", out)
        Assert.Contains("DS> Total Distance: 12.5000", out)
    End Sub

    <Fact>
    Public Sub InqDisObj_AlongACurveAndStraight()
        ' The picks project to (2,0), which is 2 along the path, and to (10,5), which is 10+5 = 15
        ' along; the distance along the object is 13, and the straight distance between those
        ' points is sqrt(64+25) = 9.4340.
        Dim h = Add(Lw(False, 0, 0, 10, 0, 10, 10))
        Assert.Contains("DS> Along Object: 13.0000  Straight: 9.4340  From Start: 2.0000 to 15.0000", Run("InqDisObj", h(0), "2,1", "12,5"))
        ' A line of text is no curve: the pick is refused and asked again.
        Dim t = Add(New DBText With {.TextString = "x"})
        Assert.Contains("DS> Select a curve only !", Run("InqDisObj", t(0), "*Cancel*"))
    End Sub

    <Fact>
    Public Sub InqDisPre_InqCrdPre_EightPlaces()
        ' From 0,1 to 1,0 the distance is sqrt(2) = 1.41421356, with deltas of 1, -1 and 0, all
        ' shown to eight places; the typed 1.123456789 is rounded to 1.12345679.
        Assert.Contains("DS> Distance: 1.41421356  Delta X: 1.00000000  Delta Y: -1.00000000  Delta Z: 0.00000000", Run("InqDisPre", "0,1", "1,0"))
        Dim out = Run("InqCrdPre", "1.123456789,2,3", "4,5", "")
        Assert.Contains("DS> X: 1.12345679  Y: 2.00000000  Z: 3.00000000", out)
        Assert.Contains("DS> X: 4.00000000  Y: 5.00000000", out)
    End Sub

    <Fact>
    Public Sub AU_AlternateUnitsToDrawingUnits()
        ' A metric drawing (INSUNITS 4) takes inches; an imperial one millimetres.
        Assert.Contains("DS> 2.0000 Inches = 50.8000 Millimeters", Run("AU", "2"))
        ' INSUNITS 1 is inches and 4 is millimetres, and 1S passes the value as a Short; 2 in x
        ' 25.4 = 50.8 mm, and the reverse division gives back 2.
        Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("INSUNITS", 1S)
        Assert.Contains("DS> 50.8000 Millimeters = 2.0000 Inches", Run("AU", "50.8"))
    End Sub

    <Fact>
    Public Sub InqColPts_ListsThePointsAndTheirPath()
        ' The legs are 0,0 to 3,4 (5) and 3,4 to 3,10 (6), so the path is 11; the points are
        ' numbered from 1, which makes 3,4 the second, and an empty first answer prints no
        ' summary.
        Dim out = Run("InqColPts", "0,0", "3,4", "3,10", "")
        Assert.Contains("DS> 2: 3.0000,4.0000,0.0000", out)
        Assert.Contains("DS> Points: 3  Path Length: 11.0000", out)
        Assert.DoesNotContain("Points:", Run("InqColPts", ""))
    End Sub

    <Fact>
    Public Sub InqCntLay_CountsBylayer()
        ' One line gets layer "0" explicitly and the other objects keep their default; all three
        ' are expected under "0", with a total of 3.
        Dim a = Ln(0, 0, 1, 1)
        a.Layer = "0"
        Dim h = Add(a, Ln(0, 0, 2, 2), New Circle(Point3d.Origin, Vector3d.ZAxis, 1))
        Dim out = Run("InqCntLay", "ALL")
        Assert.Contains("DS> 0: 3", out)
        Assert.Contains("DS> Total: 3", out)
        Assert.DoesNotContain("Total", Run("InqCntLay", ""))
    End Sub

    <Fact>
    Public Sub InqDwgSta_TablesAndObjectsByType()
        Add(Ln(0, 0, 1, 1), Ln(0, 0, 2, 2), New Circle(Point3d.Origin, Vector3d.ZAxis, 1))
        Dim out = Run("InqDwgSta")
        ' The pattern's .* allows other table counts between Layers and Blocks.
        Assert.Matches("DS> Layers: 1 .*Blocks: 0", out)
        Assert.Contains("3 Objects (CIRCLE 1, LINE 2)", out)
    End Sub

    <Fact>
    Public Sub InqObjClo_InqPntClo_NearestObjectToAPoint()
        ' From (16,0) the line is 6 away and the circle (centre 20, radius 2) is |16-20|-2 = 2
        ' away at (18,0). In the second call only the line and the circle are candidates: from
        ' (5,3) the line is 3 away at (5,0). With ALL and (5,4), the point at (5,5) is 1 away,
        ' which beats the line's 4.
        Dim h = Add(Ln(0, 0, 10, 0), New Circle(New Point3d(20, 0, 0), Vector3d.ZAxis, 2), New DBPoint(New Point3d(5, 5, 0)))
        Assert.Contains("DS> Closest: Circle [" & h(1) & "] Layer 0  Distance: 2.0000  At: 18.0000,0.0000,0.0000", Run("InqObjClo", "16,0"))
        Assert.Contains("DS> Closest: Line [" & h(0) & "] Layer 0  Distance: 3.0000  At: 5.0000,0.0000,0.0000", Run("InqPntClo", h(0) & " " & h(1), "5,3"))
        Assert.Contains("DS> Closest: DBPoint [" & h(2) & "]", Run("InqPntClo", "ALL", "5,4"))
    End Sub

    <Fact>
    Public Sub InqObjTwo_ShortestDistanceBetweenCurves()
        ' The circle's lowest point is (5,6-2) = (5,4), straight above (5,0) on the line, which
        ' gives a gap of 4.
        Dim h = Add(Ln(0, 0, 10, 0), New Circle(New Point3d(5, 6, 0), Vector3d.ZAxis, 2))
        Assert.Contains("DS> Closest Distance: 4.0000  First At: 5.0000,0.0000,0.0000  Second At: 5.0000,4.0000,0.0000", Run("InqObjTwo", h(0), h(1)))
    End Sub

    <Fact>
    Public Sub InqProPrp_SectionPropertiesOfAClosedProfile()
        ' A 4 x 6 rectangle from (1,1): Ixx = b h^3 / 12 = 72, Iyy = 32.
        Dim h = Add(Lw(True, 1, 1, 5, 1, 5, 7, 1, 7), Lw(False, 0, 0, 1, 0, 1, 1))
        ' The centroid of the 4 x 6 rectangle is (1+2, 1+3) = (3,4), and Radius X is
        ' sqrt(Ixx/Area) = sqrt(72/24) = 1.7321; the open three-point polyline h(1) has no area
        ' and is refused.
        Dim out = Run("InqProPrp", h(0))
        For Each s In {"Area: 24.0000", "Perimeter: 20.0000", "Centroid X: 3.0000", "Centroid Y: 4.0000", "Ixx: 72.0000", "Iyy: 32.0000", "Ixy: 0.0000", "Radius X: 1.7321"}
            Assert.Contains("DS> " & s, out)
        Next
        Assert.Contains("DS> The profile must be closed and have an area !", Run("InqProPrp", h(1)))
    End Sub

    <Fact>
    Public Sub InqRecLst_RectanglesBySize()
        ' The five shapes are a closed 4 x 2; a closed 2 wide by 4 high, which is counted with the
        ' 4 x 2 as "4.0000 x 2.0000: 2"; an open 3 x 3 whose last vertex repeats its first and is
        ' counted as a rectangle; a closed quadrilateral with a slanted side; and an open 4 x 2
        ' that never returns to its start. That gives three rectangles and two others.
        Dim h = Add(Lw(True, 0, 0, 4, 0, 4, 2, 0, 2), Lw(True, 0, 0, 0, 4, -2, 4, -2, 0), Lw(False, 0, 0, 3, 0, 3, 3, 0, 3, 0, 0),
                    Lw(True, 0, 0, 4, 0, 5, 2, 0, 2), Lw(False, 0, 0, 4, 0, 4, 2, 0, 2))
        Dim out = Run("InqRecLst", "ALL")
        Assert.Contains("DS> 3.0000 x 3.0000: 1", out)
        Assert.Contains("DS> 4.0000 x 2.0000: 2", out)
        Assert.Contains("DS> Rectangles: 3  Others: 2", out)
        ' The object InqObjClo finds stays selected, and the pick-set command takes it without asking.
        Run("InqObjClo", "-1,5")
        out = Run("InqRecLst")
        Assert.Contains("(implied selection: 1 found)", out)
        Assert.Contains("DS> Rectangles: 1  Others: 0", out)
    End Sub

    ' The rows of the named grid of a dialog, each as its cells joined with "|".
    Private Shared Function Rows(f As Form, grid As String) As List(Of String)
        ' Convert.ToString turns an empty cell into "", so blank cells still keep their
        ' separators, as in "Area|24.0000||".
        Return CType(Find(f, Function(c) c.Name = grid), DataGridView).Rows.Cast(Of DataGridViewRow).
            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) Convert.ToString(c.Value)))).ToList
    End Function

    <Fact>
    Public Sub InqDotNet_ListsTheLoadedAssemblies()
        Dim asm = GetType(ToolPac.AppCommands).Assembly
        ' Passing no buttons means the dialog is only read; the expected row is built from the
        ' ToolPac assembly loaded into the test itself.
        Assert.Contains("ToolPac|" & asm.GetName.Version.ToString & "|" & asm.Location, Dialog("InqDotNet", "AsmGrd", {}))
    End Sub

    <Fact>
    Public Sub InqColUse_CountsColorsAndSelectsOne()
        Dim red = Ln(0, 0, 1, 1), cir = New Circle(Point3d.Origin, Vector3d.ZAxis, 1)
        red.ColorIndex = 1 : cir.ColorIndex = 1
        Dim h = Add(red, cir, Ln(0, 0, 2, 2))
        Dim got As List(Of String) = Nothing
        ' The handler captures the rows, makes a cell in column 1 of the "|red|" row current, and
        ' clicks ColSel, so that the two objects with ColorIndex 1 are the ones reported as
        ' selected.
        Answer = Function(f)
                     got = Rows(f, "ColGrd")
                     Dim g = CType(Find(f, Function(c) c.Name = "ColGrd"), DataGridView)
                     g.CurrentCell = g.Rows(got.FindIndex(Function(r) r.Contains("|red|"))).Cells(1)
                     CType(Find(f, Function(c) c.Name = "ColSel"), Button).PerformClick()
                     Return True
                 End Function
        Dim out = Run("InqColUse")
        Assert.Equal({"|BYLAYER|1|0", "|red|2|0", "|white|0|1"}, got)
        Assert.Contains("DS> 2 Objects Selected in red", out)
    End Sub

    <Fact>
    Public Sub InqObjHov_SetsTheHoverFlagsAndOpensItsSettingsPage()
        ' As the assertions show, each status line gives the flags from before that run's option
        ' is applied: Enable after Disable/Nested still reports Disabled, plus the Settings hint,
        ' and the next run reports Enabled.
        Run("InqObjHov", "Disable")
        Run("InqObjHov", "Nested")
        Dim out = Run("InqObjHov", "Enable")
        Assert.Contains("DS> Hover Status [Disabled] Showing [Nested]", out)
        Assert.Contains(Seen, Function(t) t.Contains("Hover reactors are not turned on, use the Settings option."))
        Assert.Contains("DS> Hover Status [Enabled] Showing [Nested]", Run("InqObjHov", "Primary"))
        Assert.Contains("DS> Hover Status [Enabled] Showing [Primary]", Run("InqObjHov", "Disable"))
        Dim page As String = Nothing
        ' The handler only records which tab page the settings dialog opened on, and returns
        ' False.
        Answer = Function(f)
                     page = CType(Find(f, Function(c) c.Name = "TabCon"), TabControl).SelectedTab.Name
                     Return False
                 End Function
        Assert.Contains("DS> Hover Status [Disabled] Showing [Primary]", Run("InqObjHov", "Settings"))
        Assert.Equal("PagHover", page)
    End Sub

    ' Runs the command; in its dialog clicks the buttons in turn (their prompts take the answers, a message box is answered
    ' OK), then reads the title and the grid's rows. Gives them, then what the command wrote.
    Private Shared Function Dialog(command As String, grid As String, buttons As String(), ParamArray answers As String()) As List(Of String)
        ' state moves from 0 to 1 when the first form whose type name starts with "Inq" is seen.
        ' BeginInvoke defers the clicks to that form's own message loop, so they run after the
        ' dialog is up. state becomes 2 only once every button has been clicked, and the next call
        ' then reads the title and rows.
        Dim got As New List(Of String), state = 0
        Answer = Function(f)
                     If Not f.GetType.Name.StartsWith("Inq") Then Return False
                     If state = 0 Then
                         state = 1
                         f.BeginInvoke(Sub()
                                           For Each b In buttons
                                               CType(Find(f, Function(c) c.Name = b), Button).PerformClick()
                                           Next
                                           state = 2
                                       End Sub)
                     ElseIf state = 2 Then
                         got.Add(f.Text)
                         got.AddRange(Rows(f, grid))
                         Return False
                     End If
                     Return True
                 End Function
        ' The command's own output is appended after the title and rows, so got.Last is what the
        ' command wrote.
        got.Add(Run(command, answers))
        Return got
    End Function

    <Fact>
    Public Sub InqDetLst_EveryPropertyOfAnObject()
        Dim h = Add(New Circle(New Point3d(1, 1, 0), Vector3d.ZAxis, 2))
        Dim got = Dialog("InqDetLst", "DetGrd", {"ObjSel"}, h(0))
        Assert.Equal("ToolPac Object Detail List [Circle " & h(0) & "]", got(0))
        Assert.Contains("Radius|2", got)
        Assert.Contains("Layer|0", got)
    End Sub

    <Fact>
    Public Sub InqGrdLst_OneRowPerObject()
        Dim h = Add(Ln(0, 0, 3, 4), Lw(True, 0, 0, 2, 0, 2, 2, 0, 2))
        Dim got = Dialog("InqGrdLst", "LstGrd", {"ObjSel"}, "ALL")
        ' Skip(1) drops the title; the 3-4-5 line has a length of 5 and an empty last cell, and
        ' the 2 x 2 polyline has a perimeter of 8 and an area of 4.
        Assert.Equal({h(0) & "|Line|0|BYLAYER|ByLayer|5.0000|", h(1) & "|Polyline|0|BYLAYER|ByLayer|8.0000|4.0000"}, got.Skip(1).Take(2))
    End Sub

    <Fact>
    Public Sub InqPstLst_PropertiesOfEachClosedProfile()
        Dim h = Add(Lw(True, 1, 1, 5, 1, 5, 7, 1, 7), Lw(True, 0, 0, 2, 0, 2, 2, 0, 2), Lw(False, 0, 0, 1, 0, 1, 1))
        Dim got = Dialog("InqPstLst", "PstGrd", {"ObjSel"}, "ALL")
        ' The last value is sqrt(Iyy/Area) = sqrt(32/24) = 1.1547. The 2 x 2 square has its
        ' centroid at (1,1), and its Ixx is 2*2^3/12 = 1.3333; the open polyline is skipped and
        ' counted in the output.
        Assert.Equal(h(0) & "|24.0000|20.0000|3.0000|4.0000|72.0000|32.0000|0.0000|1.7321|1.1547", got(1))
        Assert.StartsWith(h(1) & "|4.0000|8.0000|1.0000|1.0000|1.3333|", got(2))
        Assert.Contains("DS> 1 Open Polylines Skipped", got.Last)
    End Sub

    <Fact>
    Public Sub InqPstCmp_TwoProfilesSideBySide()
        Dim h = Add(Lw(True, 1, 1, 5, 1, 5, 7, 1, 7), Lw(True, 0, 0, 2, 0, 2, 2, 0, 2), Lw(False, 0, 0, 1, 0, 1, 1))
        Dim got = Dialog("InqPstCmp", "CmpGrd", {"FstSel", "SecSel"}, h(0), h(1))
        ' The third column is the second profile minus the first: 4-24 = -20 and 8-20 = -12.
        Assert.Equal({"Area|24.0000|4.0000|-20.0000", "Perimeter|20.0000|8.0000|-12.0000"}, got.Skip(1).Take(2))
        ' An open polyline is refused with a message; the first profile stays alone.
        got = Dialog("InqPstCmp", "CmpGrd", {"FstSel", "SecSel"}, h(0), h(2))
        Assert.Contains(Seen, Function(t) t.Contains("The profile must be closed and have an area!"))
        ' After the refusal, the second-profile and difference cells stay empty.
        Assert.Equal("Area|24.0000||", got(1))
    End Sub

End Class
