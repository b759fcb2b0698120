Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' Leaders, line jumps, masks, buffers, traverses and the other drawing helpers, run as the host registers them.
Public Class LeaderTests

    Public Sub New()
        ' Fresh runs before every test.
        Fresh()
    End Sub

    Private Function Ldr() As MLeader
        ' Single also asserts that exactly one leader exists.
        Return All(Of MLeader)().Single
    End Function

    Private Function Pts(p As Polyline) As String
        ' Default number formatting: 11.5 prints as "11.5" and whole numbers print without
        ' decimals.
        Return String.Join(" ", Enumerable.Range(0, p.NumberOfVertices).Select(Function(i) p.GetPoint3dAt(i).X & "," & p.GetPoint3dAt(i).Y))
    End Function

    ''' <summary>
    ''' NaN marks no middle vertex, checked with IsNaN because NaN never equals itself.
    ''' </summary>
    Private Function Pln(x0 As Double, y0 As Double, x1 As Double, y1 As Double, Optional xMid As Double = Double.NaN) As Polyline
        Dim p As New Polyline
        p.AddVertexAt(0, New Point2d(x0, y0), 0, 0, 0) : p.AddVertexAt(1, New Point2d(x1, y1), 0, 0, 0)
        ' Inserting at index 1 puts xMid,y0 between the ends: Pln(0,0,20,0,11.5) is 0,0 11.5,0
        ' 20,0.
        If Not Double.IsNaN(xMid) Then p.AddVertexAt(1, New Point2d(xMid, y0), 0, 0, 0)
        Return p
    End Function

    <Fact>
    Public Sub LeaBas_DrawsAnEmptyLeaderFromStartToEnd()
        Run("DrwLeaBas", "0,0", "10,5")
        Assert.Equal(New Point3d(0, 0, 0), Ldr.GetFirstVertex(0))
        Assert.Equal(New Point3d(10, 5, 0), Ldr.MText.Location)
        Assert.Equal("", Ldr.MText.Contents)
    End Sub

    <Fact>
    Public Sub LeaTxt_LeaderCarriesTheText()
        Run("DrwLeaTxt", "1,1", "6,4", "Valve")
        Assert.Equal("Valve", Ldr.MText.Contents)
        Assert.Equal(New Point3d(1, 1, 0), Ldr.GetFirstVertex(0))
    End Sub

    <Fact>
    Public Sub LeaSpl_LeaderIsSplined()
        Run("DrwLeaSpl", "0,0", "5,5", "Curve")
        Assert.Equal(LeaderType.SplineLeader, Ldr.LeaderLineType)
        Assert.Equal("Curve", Ldr.MText.Contents)
    End Sub

    <Fact>
    Public Sub LeaCrd_NorthingFirstForNAndE_OtherPrefixesPutXFirst()
        Run("DrwLeaCrd", "12.5,7.25", "20,20")
        ' The default prefixes N: and E: put the northing (Y) first, with four decimals and \P as
        ' the MText line break.
        Assert.Equal("N:7.2500\PE:12.5000", Ldr.MText.Contents)
        Assert.Equal(New Point3d(12.5, 7.25, 0), Ldr.GetFirstVertex(0))
        Fresh()
        ToolPac.GenRegistry.RegPutValue("ToolPac", "AppGenSet", "LeaPrx", "X=")
        ToolPac.GenRegistry.RegPutValue("ToolPac", "AppGenSet", "LeaPry", "Y=")
        ' With the prefixes X= and Y=, X comes first.
        Run("DrwLeaCrd", "12.5,7.25", "20,20")
        Assert.Equal("X=12.5000\PY=7.2500", Ldr.MText.Contents)
    End Sub

    <Fact>
    Public Sub LeaCru_RewritesTheLeaderTextFromItsArrowPoint()
        Dim m As New MLeader With {.MText = New MText With {.Contents = "old", .Location = New Point3d(9, 9, 0)}}
        m.AddLeaderLine(New Point3d(3.5, 4.25, 0))
        ' The text comes from the arrow point 3.5,4.25, not from the text location 9,9.
        Run("DrwLeaCru", Add(m)(0))
        Assert.Equal("N:4.2500\PE:3.5000", Ldr.MText.Contents)
    End Sub

    <Fact>
    Public Sub LeaCru_AnOrdinateLabelTakesItsDefiningPoint_ALineIsNotSelected()
        Run("DrwLabCrd", "3.25,4", "6,8")
        Add(New Line(New Point3d(0, 0, 0), New Point3d(5, 5, 0)))
        ' "ALL" also takes the line, but only the ordinate label counts, so "1 found".
        Dim out = Run("DrwLeaCru", "ALL")
        Assert.Equal("N:4.0000\PE:3.2500", All(Of OrdinateDimension)().Single.DimensionText)
        Assert.Contains("1 found", out)
    End Sub

    <Fact>
    Public Sub LeaDis_LabelsTheLengthOfThePickedSegment()
        Dim h = Add(New Line(New Point3d(0, 0, 0), New Point3d(10, 0, 0)))
        ' Handle and pick point together select the segment; the arrow goes to the pick point.
        Run("DrwLeaDis", h(0) & " 3,0", "5,5")
        Assert.Equal("10.0000", Ldr.MText.Contents)
        Assert.Equal(New Point3d(3, 0, 0), Ldr.GetFirstVertex(0))
    End Sub

    <Fact>
    Public Sub LinFra_DrawsTheFractionOfTheDistance()
        ' 3/4 of the 8-unit distance ends at x = 6.
        Run("DrwLinFra", "0,0", "8,0", "3", "4")
        Assert.Equal(New Point3d(6, 0, 0), All(Of Line)().Single.EndPoint)
    End Sub

    <Fact>
    Public Sub LinJmp_BoxedJumpAtTheCrossing_SettingsKept()
        ' a vertex just past the gap end stays after it
        Dim h = Add(Pln(0, 0, 20, 0, 11.5), Pln(10, -5, 10, 5))
        ' The crossing at x = 10 with gap 2 opens 9..11; Boxed lifts the box to y = 1, and the
        ' 11.5 vertex stays after it.
        Run("DrwLinJmp", "Gap", "2", "Style", "Boxed", "Begin", h(0), h(1))
        Assert.Equal("0,0 9,0 9,1 11,1 11,0 11.5,0 20,0", Pts(All(Of Polyline)()(0)))
        ' The chosen settings are kept for the next run.
        Assert.Equal("2", Reg("DrwLinJmp", "GapDis"))
        Assert.Equal("Boxed", Reg("DrwLinJmp", "StyTyp"))
    End Sub

    <Fact>
    Public Sub LinJmp_NoneCutsTheLine_ReverseAngledJumpsTheOtherSide()
        Dim h = Add(Pln(0, 0, 20, 0), Pln(10, -5, 10, 5))
        Run("DrwLinJmp", "Gap", "2", "Style", "None", "Begin", h(0), h(1))
        ' None cuts the line into two new polylines listed after the crossing one.
        Assert.Equal({"10,-5 10,5", "0,0 9,0", "11,0 20,0"}, All(Of Polyline)().Select(AddressOf Pts))
        Fresh()
        h = Add(Pln(0, 0, 20, 0, 11.2), Pln(10, -5, 10, 5))
        ' Reverse puts the angled apex below the line at 10,-1.
        Run("DrwLinJmp", "Gap", "2", "Reverse", "Style", "Angled", "Begin", h(0), h(1))
        Assert.Equal("0,0 9,0 10,-1 11,0 11.2,0 20,0", Pts(All(Of Polyline)()(0)))
        Assert.Equal("True", Reg("DrwLinJmp", "ResRev"))
    End Sub

    <Fact>
    Public Sub MskInt_WipeoutUnderTheOutlineBoundInAGroup_HatchUnbound()
        Dim sq = Pln(0, 0, 4, 0)
        ' With the vertex added at index 2 the outline is the triangle 0,0 4,0 4,3, extents 0,0 to
        ' 4,3.
        sq.AddVertexAt(2, New Point2d(4, 3), 0, 0, 0) : sq.Closed = True
        ' "Yes" binds the wipeout and the outline into one group.
        Run("DrwMskInt", "Wipeout", Add(sq)(0), "Yes")
        Dim ext = All(Of Wipeout)().Single.GeometricExtents
        Assert.Equal(New Point3d(0, 0, 0), ext.MinPoint)
        Assert.Equal(New Point3d(4, 3, 0), ext.MaxPoint)
        Dim groups = Function()
                         Using tr = Db.TransactionManager.StartTransaction()
                             Return CType(tr.GetObject(Db.GroupDictionaryId, OpenMode.ForRead), DBDictionary).Cast(Of Object).Count
                         End Using
                     End Function
        Assert.Equal(1, groups())
        Fresh()
        sq = Pln(0, 0, 4, 0)
        sq.AddVertexAt(2, New Point2d(4, 3), 0, 0, 0) : sq.Closed = True
        ' "No" leaves the hatch without a group.
        Run("DrwMskInt", "Hatch", Add(sq)(0), "No")
        Assert.Equal(ext, All(Of Hatch)().Single.GeometricExtents)
        Assert.Equal(0, groups())
        Assert.Equal("Hatch", Reg("DrwMskInt", "MthOpt"))
    End Sub

    <Fact>
    Public Sub NetBuf_OutlinesTheDistanceAroundTheLine()
        ' A 10-unit line with distance 2: a 10x4 band plus two half circles of radius 2, area 40 +
        ' 4π.
        Run("DrwNetBuf", Add(New Line(New Point3d(1, 1, 0), New Point3d(11, 1, 0)))(0), "2")
        Dim buf = All(Of Polyline)().Single
        Assert.True(buf.Closed)
        ' The area may fall up to 0.1 below the exact value.
        Assert.InRange(buf.Area, 40 + Math.PI * 4 - 0.1, 40 + Math.PI * 4)
        Assert.Equal(New Point3d(-1, -1, 0), buf.GeometricExtents.MinPoint)
        Assert.Equal(New Point3d(13, 3, 0), buf.GeometricExtents.MaxPoint)
    End Sub

    <Fact>
    Public Sub PlnTrv_WalksDistancesAndTurns_CloseClosesIt()
        ' The first leg of 10 goes up from 0,0; East turns the next leg to +X; Close closes back
        ' to the start.
        Run("DrwPlnTrv", "0,0", "10", "East", "10", "Close")
        Dim p = All(Of Polyline)().Single
        Assert.Equal("0,0 0,10 10,10", Pts(p))
        Assert.True(p.Closed)
    End Sub

    <Fact>
    Public Sub PlnTrv_UndoDropsTheLastLeg_AngleTurnsToAMathAngle_EnterLeavesItOpen_CancelDrawsNothing()
        ' Right turns the heading east before its leg; Undo drops the 4-unit leg but the expected
        ' points show the heading stays east, so Left goes north to 5,18; Angle 0 is east, so 2
        ' more to 7,18; "" ends the polyline open.
        Run("DrwPlnTrv", "5,5", "10", "Right", "4", "Undo", "Left", "3", "Angle", "0", "2", "")
        Dim p = All(Of Polyline)().Single
        Assert.Equal("5,5 5,15 5,18 7,18", Pts(p))
        Assert.False(p.Closed)
        ' Cancelling leaves only the first polyline.
        Run("DrwPlnTrv", "0,0", "10", "*Cancel*")
        Assert.Single(All(Of Polyline)())
    End Sub

    <Fact>
    Public Sub ShaRec_SquaredShadowOnTheRightAndBottom_SettingsKept()
        ' For a 0,0–10,5 rectangle with width 0.5, the shadow runs 0.25 outside the right and
        ' bottom edges, starting 0.5 in from the top-right and bottom-left corners.
        Run("DrwShaRec", "Squared", "0.5", "0,0", "10,5")
        Dim p = All(Of Polyline)().Single
        Assert.Equal("10.25,4.5 10.25,-0.25 0.5,-0.25", Pts(p))
        Assert.Equal(0.5, p.GetStartWidthAt(0))
        Assert.Equal("0.5", Reg("DrwShaRec", "WidRes"))
        Fresh()
        ' Radius 1 rounds the corner: the arc runs from 10.25,0.75 to 9.25,-0.25.
        Run("DrwShaRec", "Rounded", "0.5", "1", "0,0", "10,5")
        p = All(Of Polyline)().Single
        Assert.Equal("10.25,4.5 10.25,0.75 9.25,-0.25 0.5,-0.25", Pts(p))
        ' A bulge of tan(90°/4) gives a quarter circle; the minus sign makes it clockwise.
        Assert.Equal(-Math.Tan(Math.PI / 8), p.GetBulgeAt(1), 9)
    End Sub

    <Fact>
    Public Sub PntPer_PointsAtEachPercent_NothingOnANonLinearObject()
        Dim h = Add(New Line(New Point3d(0, 0, 0), New Point3d(10, 0, 0)), New DBPoint(New Point3d(5, 5, 0)))
        ' 25% and 60% of a 10-unit line give 2.5 and 6; the point already in the drawing stays
        ' first in the list.
        Dim out = Run("DrwPntPer", h(0), "25", "60", "")
        Assert.Equal({New Point3d(5, 5, 0), New Point3d(2.5, 0, 0), New Point3d(6, 0, 0)}, All(Of DBPoint)().Select(Function(p) p.Position))
        Assert.Contains("DS> Point At: 2.5,0,0", out)
        ' A point is not linear, so no percent points are added.
        Run("DrwPntPer", h(1), "50", "")
        Assert.Equal(3, All(Of DBPoint)().Count)
    End Sub

    <Fact>
    Public Sub TxtOut_DrawsTheGlyphOutlinesAtThePoint_HeightIsTheCapHeight()
        Answer = Function(f)
                     ' Answer fills the text dialog and presses OK.
                     Find(f, Function(c) c.Name = "TxtStr").Text = "HO"
                     Find(f, Function(c) c.Name = "TxtHgt").Text = "10"
                     Press(f, "OK")
                     Return True
                 End Function
        Run("DrwTxtOut", "100,50")
        Dim lst = All(Of Polyline)()
        ' H is one closed outline; O is two, outer and inner.
        Assert.Equal(3, lst.Count)
        Assert.True(lst.All(Function(p) p.Closed))
        Dim ext = lst(0).GeometricExtents
        ' The height of 10 is H's cap height, so it spans exactly 50 to 60 above the pick point.
        Assert.Equal(50, ext.MinPoint.Y, 6)
        Assert.Equal(60, ext.MaxPoint.Y, 6)
        Assert.True(lst(1).GeometricExtents.MinPoint.X > ext.MaxPoint.X)
        Assert.Equal("10", Reg("DrwTxtOut", "TxtHgt"))
    End Sub

    <Fact>
    Public Sub TxtOut_EmptyTextKeepsTheDialogOpen_CancelDrawsNothing()
        Dim hgt = "", stayed = False
        Answer = Function(f)
                     hgt = Find(f, Function(c) c.Name = "TxtHgt").Text
                     Press(f, "OK")
                     ' OK with empty text leaves the dialog open.
                     stayed = f.Visible
                     Press(f, "Cancel")
                     Return True
                 End Function
        Run("DrwTxtOut")
        ' 2.5 is the height shown with no saved value.
        Assert.Equal("2.5", hgt)
        Assert.True(stayed)
        Assert.Empty(All(Of Entity)())
        ' Cancelling saves no height.
        Assert.Null(Reg("DrwTxtOut", "TxtHgt"))
    End Sub

    <Fact>
    Public Sub WrpPts_OutlinesTheOuterPoints_EmptySelectionDrawsNothing()
        Dim h = Add(New DBPoint(New Point3d(0, 0, 0)), New DBPoint(New Point3d(10, 0, 0)), New DBPoint(New Point3d(10, 10, 0)), New DBPoint(New Point3d(0, 10, 0)), New DBPoint(New Point3d(5, 5, 0)))
        ' The middle point lies inside, so it is not part of the outline.
        Run("DrwWrpPts", String.Join(" ", h))
        Dim p = All(Of Polyline)().Single
        Assert.Equal("0,0 0,10 10,10 10,0", Pts(p))
        Assert.True(p.Closed)
        ' An empty selection adds no outline.
        Run("DrwWrpPts", "")
        Assert.Single(All(Of Polyline)())
    End Sub

    <Fact>
    Public Sub DSFATN_MovesToTheElevation_UcsCheckLeavesTiltedObjects()
        Dim h = Add(New Line(New Point3d(1, 1, 5), New Point3d(11, 1, 7)), New Circle(New Point3d(20, 20, 3), Vector3d.ZAxis, 2))
        ' With the UCS check off ("No") every object moves to elevation 1.5.
        Run("DSFATN", String.Join(" ", h), "No", "1.5")
        Assert.Equal(New Point3d(11, 1, 1.5), All(Of Line)().Single.EndPoint)
        Assert.Equal(New Point3d(20, 20, 1.5), All(Of Circle)().Single.Center)
        Fresh()
        h = Add(New Circle(New Point3d(0, 0, 3), New Vector3d(1, 0, 1), 2), New Circle(New Point3d(9, 9, 3), Vector3d.ZAxis, 2))
        ' With the check on, the circle tilted on normal (1,0,1) is removed from the selection and
        ' keeps Z 3; the flat circle goes to 0.
        Dim out = Run("DSFATN", String.Join(" ", h), "Yes", "0")
        Assert.Contains("Total of (1) Objects Removed from SelectionSet !!!", out)
        Assert.Equal({3.0, 0.0}, All(Of Circle)().Select(Function(c) c.Center.Z))
    End Sub

    <Fact>
    Public Sub LeaBas_CancelledPromptDrawsNothing()
        ' Cancelling at the second point leaves the drawing empty.
        Run("DrwLeaBas", "0,0", "*Cancel*")
        Assert.Empty(All(Of Entity)())
    End Sub

End Class
