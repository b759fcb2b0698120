Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' The Objects commands (ObjAcqPrp ... ObjNudMov) run behind the licence on drawings made here.
Public Class ObjectTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so each test starts by calling
    ''' Fresh; the ObjExpLow test calls it again partway through.
    ''' </summary>
    Public Sub New()
        Fresh()
    End Sub

    Private Shared Function P(x As Double, y As Double, Optional z As Double = 0) As Point3d
        Return New Point3d(x, y, z)
    End Function

    Private Shared Function Ln(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Line
        Return New Line(P(x1, y1), P(x2, y2))
    End Function

    Private Shared Function Ci(x As Double, y As Double, r As Double) As Circle
        Return New Circle(P(x, y), Vector3d.ZAxis, r)
    End Function

    ''' <summary>
    ''' Looks up a control of the dialog by its Name through Find, so the dialog answers below can
    ''' reach tick boxes, text boxes and grids by name.
    ''' </summary>
    Private Shared Function C(f As Control, name As String) As Control
        Return Find(f, Function(x) x.Name = name)
    End Function

    ''' <summary>
    ''' Gives each Line as "start end" text, ordinally sorted so the asserts don't depend on the
    ''' order the lines come back; ordinally '-' sorts before '0' and '0' before '5', so "(5,-5,0)
    ''' …" comes before "(5,0,0) …", and "(0,0,0) …" comes first.
    ''' </summary>
    Private Shared Function Ends() As IEnumerable(Of String)
        Return All(Of Line)().Select(Function(l) l.StartPoint.ToString & " " & l.EndPoint.ToString).OrderBy(Function(s) s, StringComparer.Ordinal)
    End Function

    ''' <summary>
    ''' Reads every Group in the drawing's group dictionary inside its own read-only transaction,
    ''' which is disposed without a commit.
    ''' </summary>
    Private Shared Function Groups() As List(Of Group)
        Using tr = Db.TransactionManager.StartTransaction()
            Dim dic = CType(tr.GetObject(Db.GroupDictionaryId, OpenMode.ForRead), DBDictionary)
            Return dic.Cast(Of DBDictionaryEntry).Select(Function(d) CType(tr.GetObject(d.Value, OpenMode.ForRead), Group)).ToList
        End Using
    End Function

    <Fact>
    Public Sub ObjAcqPrp_CopiesTheTickedProperties()
        ' h(0) is the source line (colour 5, linetype scale 3); h(1) and h(2) are the targets
        ' passed as one space-separated answer.
        Dim h = Add(New Line(P(0, 0), P(1, 0)) With {.ColorIndex = 5, .LinetypeScale = 3}, Ln(0, 1, 1, 1), Ci(0, 0, 1))
        Answer = Function(f)
            Press(f, "< Object")
            CType(C(f, "ColTog"), CheckBox).Checked = True
            CType(C(f, "LtsTog"), CheckBox).Checked = False
            Press(f, "OK")
            Return True
        End Function
        Run("ObjAcqPrp", h(0), h(1) & " " & h(2))
        ' The target line takes colour 5 but keeps linetype scale 1 because LtsTog was unticked,
        ' giving "5 1" beside the source's "5 3"; the circle keeps colour 256.
        Assert.Equal({"5 1", "5 3"}, All(Of Line)().Select(Function(l) l.ColorIndex & " " & l.LinetypeScale).OrderBy(Function(x) x))
        Assert.Equal(256, All(Of Circle)().Single.ColorIndex)
    End Sub

    <Fact>
    Public Sub ObjAliStk_AlignsToTheCommonBox_StacksWithTheGap()
        ' Boxes: (0,9) r1 spans x -1..1, (5,-3) r3 spans x 2..8, (20,-1) r1 spans x 19..21, so the
        ' common box starts at x = -1.
        Dim h = String.Join(" ", Add(Ci(0, 9, 1), Ci(5, -3, 3), Ci(20, -1, 1)))
        Run("ObjAliStk", "Align", h)
        ' Align puts every left edge on -1 and leaves y alone: centre x 5 goes to -1 + 3 = 2, and
        ' centre x 20 goes to -1 + 1 = 0.
        Assert.Equal({P(0, 9), P(2, -3), P(0, -1)}, All(Of Circle)().Select(Function(c) c.Center))
        Run("ObjAliStk", "Gap", "0.5", "Stack", h) ' two of them with the same top
        ' Stacking keeps the top circle (y 8..10) and puts each next top 0.5 below the bottom
        ' above it: 8 - 0.5 = 7.5 gives centre 7.5 - 3 = 4.5, then 1.5 - 0.5 = 1 gives centre 0.
        Assert.Equal({P(0, 9), P(2, 4.5), P(0, 0)}, All(Of Circle)().Select(Function(c) c.Center))
        ' The gap and the stack choice are read back from the stored settings, so they outlast the
        ' command.
        Assert.Equal({"0.5", "Stack"}, {Reg("ObjAliStk", "GapVal"), Reg("ObjAliStk", "TopOpt")})
        Assert.Contains("Horz/Vert Both Set to None", Run("ObjAliStk", "Horz", "None", "Vert", "None", "Align"))
    End Sub

    <Fact>
    Public Sub ObjBrkDiv_BreaksIntoEqualParts()
        Run("ObjBrkDiv", Add(Ln(0, 0, 10, 0))(0), "4")
        ' 10 / 4 = 2.5, so the four pieces start at 0, 2.5, 5 and 7.5.
        Assert.Equal({0.0, 2.5, 5, 7.5}, All(Of Line)().Select(Function(l) l.StartPoint.X).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub ObjBrkMea_BreaksByTheLength()
        Run("ObjBrkMea", Add(Ln(0, 0, 10, 0))(0), "3")
        ' Pieces of length 3 start at 0, 3, 6 and 9; the last one runs only from 9 to 10.
        Assert.Equal({0.0, 3, 6, 9}, All(Of Line)().Select(Function(l) l.StartPoint.X).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub ObjBrkPnt_BreaksAtThePick_DeleteErasesThePiecePicked()
        Dim h = Add(Ln(0, 0, 10, 0))
        ' Handles are hex text: the handle is parsed base 16, raised by 2 and written back in
        ' upper-case hex (for example "2A" gives 42 + 2 = 44, "2C") to name a second piece, which
        ' is picked at 9,0.
        Run("ObjBrkPnt", "Delete", h(0) & " 4,0", (Convert.ToInt64(h(0), 16) + 2).ToString("X") & " 9,0") ' the second piece
        Assert.Equal({"(0,0,0) (4,0,0)"}, Ends())
        Assert.Equal("Delete", Reg("ObjBrkPnt", "PriOpt"))
    End Sub

    <Fact>
    Public Sub ObjBrkObj_BreaksEachCurveWhereTheOthersCross()
        ' The lines cross at (5,0), so each is split there, leaving four lines that all end at
        ' (5,0).
        Assert.Contains("Successfully broken 2 objects", Run("ObjBrkObj", String.Join(" ", Add(Ln(0, 0, 10, 0), Ln(5, -5, 5, 5)))))
        Assert.Equal({"(0,0,0) (5,0,0)", "(5,-5,0) (5,0,0)", "(5,0,0) (10,0,0)", "(5,0,0) (5,5,0)"}, Ends())
    End Sub

    <Fact>
    Public Sub ObjClnCir_PutsAWipeoutUnderEachCircle()
        Run("ObjClnCir", Add(Ci(1, 1, 2))(0))
        Using tr = Db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Db), OpenMode.ForRead), BlockTableRecord)
            ' The full draw order of model space lists the Wipeout before the Circle, so the
            ' wipeout is drawn beneath it.
            Dim ord = CType(tr.GetObject(ms.DrawOrderTableId, OpenMode.ForRead), DrawOrderTable).GetFullDrawOrder(0)
            Assert.Equal({"Wipeout", "Circle"}, ord.Cast(Of ObjectId).Select(Function(i) tr.GetObject(i, OpenMode.ForRead).GetType.Name))
        End Using
    End Sub

    <Fact>
    Public Sub ObjCirRes_MovesEndsOnACircleToItsCentre()
        Dim h = Add(Ci(0, 0, 2), Ln(2, 0, 10, 0))
        ' The line's start (2,0) lies on the radius-2 circle about the origin, so it moves to the
        ' centre (0,0); the end at (10,0) is not on the circle and stays.
        Run("ObjCirRes", String.Join(" ", h))
        Assert.Equal({"(0,0,0) (10,0,0)"}, Ends())
        ' With only the line picked, there is no circle to work from and the command reports it.
        Assert.Contains("No Circle Objects Selected", Run("ObjCirRes", h(1)))
    End Sub

    <Fact>
    Public Sub ObjCnvTyp_CircleToPolylineOrEllipse_ChoiceRemembered()
        Dim h = Add(Ci(1, 1, 2), Ci(9, 9, 3))
        Run("ObjCnvTyp", "Circle", "Polyline", h(0))
        ' A radius-2 circle gives a polyline of area pi * 2 * 2 ≈ 12.566371, compared to 6
        ' decimals.
        Assert.Equal(Math.PI * 4, All(Of Polyline)().Single.Area, 6)
        ' The empty first answer takes the remembered "Circle" choice from the previous run.
        Run("ObjCnvTyp", "", "Ellipse", h(1))
        ' The ellipse keeps the circle's centre (9,9) and radius 3, so its extents are 9 ± 3 on
        ' both axes.
        Assert.Equal("((6,6,0),(12,12,0))", All(Of Ellipse)().Single.GeometricExtents.ToString)
        Assert.Equal({"Circle", "Ellipse"}, {Reg("ObjCnvTyp", "PriOpt"), Reg("ObjCnvTyp", "CirOpt")})
        ' a mirrored arc gives a polyline that bulges the same way
        Dim arc As New Arc With {.Center = P(0, 0, 5), .Normal = -Vector3d.ZAxis, .Radius = 10, .StartAngle = 0, .EndAngle = Math.PI / 2}
        ' The expected midpoint is taken from the source arc before the command replaces it.
        Dim want = ToolPac.SupExtArc.MidPoint(arc)
        Run("ObjCnvTyp", "Arc", "2dpoly", Add(arc)(0))
        ' Index 1 is the polyline made from the arc, the one from the circle being index 0;
        ' parameter 0.5 is halfway along its single arc segment, which must land on the arc's own
        ' midpoint.
        Assert.Equal(0, All(Of Polyline)()(1).GetPointAtParameter(0.5).DistanceTo(want), 6)
    End Sub

    <Fact>
    Public Sub ObjDelDup_ErasesTheCopies()
        ' Of the two identical lines one is a copy, so three entities become two.
        Assert.Contains("Total of (1) Duplicate Found", Run("ObjDelDup", String.Join(" ", Add(Ln(0, 0, 10, 0), Ln(0, 0, 10, 0), Ci(0, 0, 2)))))
        Assert.Equal(2, All(Of Entity)().Count)
        Add(New Line(P(0, 0), P(10, 0)) With {.ColorIndex = 1}) ' the same line in another colour is no copy
        ' The remaining line, the circle and the red line all differ, so the run over every object
        ' finds nothing.
        Assert.Contains("No Duplicate Objects Found", Run("ObjDelDup", "ALL"))
    End Sub

    <Fact>
    Public Sub ObjDelNul_ErasesEmptyTexts()
        Add(New DBText With {.TextString = ""}, New DBText With {.TextString = "x"})
        ' Only the text whose string is empty goes; the "x" text stays, so a second run finds
        ' none.
        Assert.Contains("Total of (1) Empty Text Objects Deleted", Run("ObjDelNul"))
        Assert.Contains("No Empty Text Objects Found", Run("ObjDelNul"))
    End Sub

    <Fact>
    Public Sub ObjDelPrx_NoProxiesHere()
        Add(Ln(0, 0, 1, 0))
        Assert.Contains("No Proxy Objects found", Run("ObjDelPrx"))
    End Sub

    <Fact>
    Public Sub ObjDelZer_ErasesCurvesNoLongerThanTheFuzz()
        Dim h = Add(Ln(0, 0, 0, 0), Ln(0, 0, 0.5, 0), Ln(0, 0, 10, 0), New DBPoint(P(0, 0)))
        ' The empty answer keeps the default fuzz, and this run removes the zero-length line.
        Run("ObjDelZer", String.Join(" ", h), "")
        ' A fuzz of 0.5 also removes the line that is exactly 0.5 long, while the 10-long line and
        ' the point, which is no curve, stay.
        Run("ObjDelZer", "ALL", "0.5")
        Assert.Equal(10, All(Of Line)().Single.Length)
        Assert.Single(All(Of DBPoint)())
    End Sub

    <Fact>
    Public Sub ObjElvTxt_RaisesNumericTextsToTheirValue()
        Run("ObjElvTxt", String.Join(" ", Add(New DBText With {.TextString = "12.5"}, New DBText With {.TextString = "A1", .Position = P(5, 1, 2)})))
        ' "12.5" reads as a number, so its text goes to z 12.5; "A1" does not, so that text keeps
        ' its z of 2.
        Assert.Equal({12.5, 2}, All(Of DBText)().Select(Function(t) t.Position.Z))
    End Sub

    <Fact>
    Public Sub ObjExpLow_ReplacesTheObjectByItsMetafileGeometry()
        Run("ObjExpLow", Add(New Circle(P(0, 0), Vector3d.ZAxis, 2) With {.ColorIndex = 4})(0))
        Dim pl = All(Of Polyline)().Single
        ' The polyline keeps the circle's colour 4 and its size, with extents from -2 to 2 on both
        ' axes.
        Assert.Equal({"4", "((-2,-2,0),(2,2,0))"}, {pl.ColorIndex.ToString, pl.GeometricExtents.ToString})
        ' a line with no height keeps its size; a text that gives no metafile stays
        Fresh()
        Run("ObjExpLow", Add(New Line(P(0, 0), P(10, 0)))(0))
        Assert.Equal("((0,0,0),(10,0,0))", All(Of Polyline)().Single.GeometricExtents.ToString)
        Run("ObjExpLow", Add(New DBText With {.TextString = "", .Position = P(1, 1), .Height = 1})(0))
        ' An empty text gives no metafile geometry, so the DBText is left in place.
        Assert.Single(All(Of DBText)())
    End Sub

    <Fact>
    Public Sub ObjGluLin_GridJoinsEachRow_PairJoinsTheFarEnds()
        ' The two pieces at y 0 (0..4 and 6..10) share a row and become one line from 0 to 10; the
        ' vertical and the slanted lines have no partner and are kept.
        Run("ObjGluLin", "Grid", String.Join(" ", Add(Ln(0, 0, 4, 0), Ln(6, 0, 10, 0), Ln(0, 5, 0, 8), Ln(20, 20, 23, 24))))
        Assert.Equal({"(0,0,0) (10,0,0)", "(0,5,0) (0,8,0)", "(20,20,0) (23,24,0)"}, Ends())
        Dim k = Add(Ln(0, 20, 4, 20), Ln(10, 20, 6, 20))
        ' The second line runs from 10 back to 6; Pair joins the two far ends, 0 and 10, whatever
        ' each line's direction.
        Run("ObjGluLin", "Pair", k(0), k(1))
        Assert.Equal({"(0,0,0) (10,0,0)", "(0,20,0) (10,20,0)", "(0,5,0) (0,8,0)", "(20,20,0) (23,24,0)"}, Ends())
    End Sub

    <Fact>
    Public Sub ObjGrpCmd_CreatesAddsRemovesExplodes()
        Dim h = Add(Ln(0, 0, 1, 0), Ln(0, 1, 1, 1), Ci(0, 0, 1))
        Assert.Contains("Group [Doors] Created With (2) Objects", Run("ObjGrpCmd", "Create", h(0) & " " & h(1), "Doors"))
        ' "doors" is refused against the existing "Doors", so group names are compared without
        ' regard to case.
        Assert.Contains("Already Exists", Run("ObjGrpCmd", "Create", h(2), "doors"))
        ' The member h(0) names the group to change, and h(2) is the object added to it.
        Run("ObjGrpCmd", "Add", h(0), h(2))
        Assert.Equal(3, Groups().Single.GetAllEntityIds.Length)
        Run("ObjGrpCmd", "Remove", h(1))
        Assert.Equal(2, Groups().Single.GetAllEntityIds.Length)
        ' Picking a member is enough to explode its whole group.
        Run("ObjGrpCmd", "Explode", h(0))
        Assert.Empty(Groups())
        Assert.Contains("Not Grouped", Run("ObjGrpCmd", "Add", h(0)))
    End Sub

    <Fact>
    Public Sub ObjGrpMgr_EditsAndDeletesGroups()
        Dim h = Add(Ln(0, 0, 1, 0), Ln(0, 1, 1, 1))
        Run("ObjGrpCmd", "Create", h(0), "A")
        ' An empty name gives an anonymous group, listed below as "*A1".
        Run("ObjGrpCmd", "Create", h(1), "")
        Answer = Function(f)
            Dim grd = CType(C(f, "GrpGrd"), DataGridView)
            ' Cell 0 holds the name and cell 3 the member count; cells 1 and 2 are the description
            ' and the selectable flag, set here and checked after OK.
            Assert.Equal({"A 1", "*A1 1"}, grd.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value & " " & r.Cells(3).Value))
            grd.Rows(0).Cells(1).Value = "door"
            grd.Rows(0).Cells(2).Value = False
            grd.ClearSelection() : grd.Rows(1).Selected = True
            Press(f, "Delete")
            Press(f, "OK")
            Return True
        End Function
        Run("ObjGrpMgr")
        Dim g = Groups().Single
        ' The edits to row 0 are written back and the selected anonymous group is deleted, leaving
        ' one group.
        Assert.Equal({"A", "door", "False"}, {g.Name, g.Description, g.Selectable.ToString})
    End Sub

    <Fact>
    Public Sub ObjHypEdt_SetsShowsAndRemovesTheLink_ObjHypOpnHandsItToTheDesktopOpener()
        Dim h = Add(Ln(0, 0, 1, 0), Ci(0, 0, 1))
        Dim doc = Path.Combine(Path.GetTempPath(), "spec " & Guid.NewGuid.ToString("N") & ".txt")
        ' Builds a dialog answer that fills in the link name n and the description "Spec"; an
        ' empty n later removes the link.
        Dim link = Function(n As String) Function(f As Form)
            Press(f, "Select")
            C(f, "HypNam").Text = n
            C(f, "HypDsc").Text = "Spec"
            Press(f, "OK")
            Return True
        End Function
        Answer = link(doc)
        Run("ObjHypEdt", h(0) & " " & h(1))
        Dim hl = All(Of Circle)().Single.Hyperlinks
        Assert.Equal({doc, "Spec"}, {hl(0).Name, hl(0).Description})
        ' an xdg-open first on the PATH that notes what it was given
        Dim bin = Directory.CreateDirectory(doc & ".bin").FullName, was = Environment.GetEnvironmentVariable("PATH")
        ' The script writes its arguments to the file "given" in the same folder, so the test can
        ' see what the opener received.
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & bin & "/given""" & vbLf)
        ' chmod +x makes the script runnable so that it is found on the PATH.
        Process.Start("chmod", "+x """ & Path.Combine(bin, "xdg-open") & """").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", bin & ":" & was)
        Try
            Assert.Contains("DS> [" & doc & "]", Run("ObjHypOpn", h(1)))
            Dim given = Path.Combine(bin, "given")
            ' The opener runs as a separate process, so the file is polled up to 100 times at 50
            ' ms, about 5 s, before the read.
            For i = 1 To 100
                If File.Exists(given) AndAlso File.ReadAllText(given) <> "" Then Exit For
                Threading.Thread.Sleep(50)
            Next
            Assert.Equal(doc, File.ReadAllText(given).TrimEnd())
        Finally
            ' The PATH is restored and the folder removed even when an assert above fails.
            Environment.SetEnvironmentVariable("PATH", was)
            Directory.Delete(bin, True)
        End Try
        Answer = link("")
        Run("ObjHypEdt", h(0))
        ' Both objects had the link from the first run; the empty name removes it from the line
        ' only.
        Assert.Equal({0, 1}, {All(Of Line)().Single.Hyperlinks.Count, All(Of Circle)().Single.Hyperlinks.Count})
    End Sub

    <Fact>
    Public Sub ObjLayCol_LayerNamedForTheColour_BadPrefixRefused()
        Using tr = Db.TransactionManager.StartTransaction()
            ' The layer "Red" with colour 1 must exist and be committed before the second line can
            ' be put on it.
            ToolPac.SupExtDatabase.LayerAdd(Db, "Red", 1)
            tr.Commit()
        End Using
        ' a line ByLayer on a red layer goes to the red layer C-001
        Dim h = Add(New Line(P(0, 0), P(4, 0)) With {.ColorIndex = 3}, New Line(P(0, 1), P(4, 1)) With {.Layer = "Red"})
        Run("ObjLayCol", String.Join(" ", h), "C-")
        ' The explicit colour 3 gives layer "C-003" and the line goes to ByLayer (256); the colour
        ' is written as three digits after the prefix.
        Assert.Equal({"C-003 256", "C-001 256"}, All(Of Line)().Select(Function(l) l.Layer & " " & l.ColorIndex))
        Assert.Contains("Invalid Character in Specified Prefix", Run("ObjLayCol", h(0), "A*"))
        ' The refused prefix leaves the line's layer as it was.
        Assert.Equal("C-003", All(Of Line)()(0).Layer)
    End Sub

    <Fact>
    Public Sub ObjLayTyp_LayerNamedForTheType()
        Run("ObjLayTyp", String.Join(" ", Add(Ln(0, 0, 4, 0), Ci(0, 0, 1))))
        ' Each object goes to a layer named for its type in upper case.
        Assert.Equal({"LINE", "CIRCLE"}, All(Of Entity)().Select(Function(e) e.Layer))
    End Sub

    <Fact>
    Public Sub ObjMgrDia_CountsByType_ErasesAndSelects()
        Add(Ln(0, 0, 1, 0), Ci(0, 0, 1), Ci(5, 0, 1), New DBPoint(P(0, 0)))
        Answer = Function(f)
            Dim grd = CType(C(f, "ObjGrd"), DataGridView)
            ' Rows list each type with its count, sorted by name: CIRCLE, LINE, POINT.
            Assert.Equal({"CIRCLE 2", "LINE 1", "POINT 1"}, grd.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value & " " & r.Cells(1).Value))
            grd.ClearSelection() : grd.Rows(2).Selected = True
            Press(f, "Erase")
            ' Erase removes the point and drops its row from the grid at once.
            Assert.Equal(2, grd.Rows.Count)
            grd.ClearSelection() : grd.Rows(0).Selected = True
            Press(f, "Select")
            Return True
        End Function
        Run("ObjMgrDia")
        Assert.Empty(All(Of DBPoint)())
        Run("ObjLayTyp") ' takes the selection left
        ' The line stays on layer "0", while both circles, being the selection left by Select, go
        ' to "CIRCLE".
        Assert.Equal({"0", "CIRCLE", "CIRCLE"}, All(Of Entity)().Select(Function(e) e.Layer))
    End Sub

    <Fact>
    Public Sub ObjModFlt_FlattensToTheElevation()
        Run("ObjModFlt", Add(New Line(P(0, 0, 3), P(4, 0, 5)))(0), "No", "2")
        ' Both ends, at z 3 and z 5, go to the elevation 2.
        Assert.Equal({"(0,0,2) (4,0,2)"}, Ends())
        Run("ObjModFlt", Add(New AlignedDimension(P(0, 0, 3), P(10, 0, 3), P(5, 2, 3), "", ObjectId.Null))(0), "No", "2")
        Dim d = All(Of AlignedDimension)().Single
        ' All three defining points of the dimension are moved to z 2, not just its line.
        Assert.Equal({2.0, 2.0, 2.0}, {d.XLine1Point.Z, d.XLine2Point.Z, d.DimLinePoint.Z})
    End Sub

    <Fact>
    Public Sub ObjNudMov_MovesTheSelectionByTheStep_BadStepRefused()
        Dim h = Add(Ln(0, 0, 1, 0)), acted = False
        Answer = Function(f)
            ' Forms other than the nudge dialog get False, and the nudge dialog is acted on once
            ' only; a second visit just gets True.
            If TypeOf f IsNot ToolPac.ObjNudge OrElse acted Then Return TypeOf f Is ToolPac.ObjNudge ' the message box: the harness
            acted = True
            Press(f, "Select")
            C(f, "NudDis").Text = "2.5"
            ' At a step of 2.5, Up gives y 2.5 and two Rights give x 5.
            Press(f, "Up") : Press(f, "Right") : Press(f, "Right")
            C(f, "NudDis").Text = "x"
            ' Left and Close are posted to run after this answer returns; with the step "x" the
            ' Left move is refused.
            f.BeginInvoke(Sub()
                Press(f, "Left")
                Press(f, "Close")
            End Sub)
            Return True
        End Function
        Assert.Contains("Invalid Step Distance", Run("ObjNudMov", h(0)))
        ' The refused step leaves the line at (5, 2.5).
        Assert.Equal(P(5, 2.5), All(Of Line)().Single.StartPoint)
        ' The stored step is still the last valid one, 2.5, not "x".
        Assert.Equal("2.5", Reg("ObjNudMov", "NudDis"))
    End Sub

    <Fact>
    Public Sub ObjDatMgr_ListsEditsAndWritesTheXdata()
        Dim l = Ln(0, 0, 1, 0), h = Add(l)
        ' Xdata is attached by handle value with an app name, matching type codes and values.
        ToolPac.ObjXdataAddX(l.Handle.Value, "ACME", {1000, 1040}, {"door", 2.5})
        ToolPac.ObjXdataAddX(l.Handle.Value, "OLD", {1070}, {CShort(7)})
        Run("ObjDatMgr")
        Dim pal = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "ObjDatMgr")
        Dim grd = CType(C(pal, "DatGrd"), DataGridView), bar = CType(C(pal, "DatBar"), ToolStrip)
        ' The handle is queued as the answer to the select prompt that the DatSel button raises.
        Autodesk.AutoCAD.EditorInput.PromptInput.Append(h(0))
        Output(Sub() bar.Items("DatSel").PerformClick())
        ' Rows list the app name, type code and value, leaving out the grid's empty new row.
        Assert.Equal({"ACME 1000 door", "ACME 1040 2.5", "OLD 1070 7"}, grd.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) String.Join(" ", r.Cells.Cast(Of DataGridViewCell).Select(Function(x) x.Value))))
        Output(Sub()
            grd.Rows(0).Cells(2).Value = "window"
            grd.Rows.Add("NEW", "1010", "1,2,3")
            grd.ClearSelection() : grd.Rows(2).Selected = True
            ' Row 2 (OLD 1070 7) is deleted before Apply writes the grid back.
            bar.Items("DatDel").PerformClick()
            bar.Items("DatApp").PerformClick()
        End Sub)
        ' Each app's data opens with a 1001 entry naming it, followed by its own entries; the 1010
        ' value "1,2,3" is stored as a point.
        Assert.Equal("(1001,ACME) (1000,window) (1040,2.5) (1001,NEW) (1010,(1,2,3))", String.Join(" ", All(Of Line)().Single.XData.AsArray))
    End Sub

    <Fact>
    Public Sub CancelledOrEmptyPicks_LeaveTheDrawing()
        Dim h = Add(Ln(0, 0, 10, 0))
        ' Cancelling the divisions prompt leaves the line whole.
        Run("ObjBrkDiv", h(0), "*Cancel*")
        ' An empty selection creates no group.
        Run("ObjGrpCmd", "Create", "", "x")
        Run("ObjCnvTyp", "Circle", "Polyline", "")
        ' A text object is refused as not linear, so nothing is broken.
        Assert.Contains("Select Object Was Not Linear", Run("ObjBrkDiv", Add(New DBText With {.TextString = "t"})(0), "2"))
        Assert.Equal({"(0,0,0) (10,0,0)"}, Ends())
        Assert.Empty(Groups())
    End Sub
End Class
