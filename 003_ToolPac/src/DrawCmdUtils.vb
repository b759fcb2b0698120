' Interactive drawing commands for the active AutoCAD drawing: curves, bounding shapes, buffers,
' coordinate and distance labels, leaders, line jumps, masks, node boundaries and traverses. Each
' public Sub is a self-contained command. It resets the command help, prompts step by step and in
' most cases exits at the first prompt that does not come back OK, so nothing is written until the
' required input is complete. The geometry is then created or edited inside a transaction that is
' committed at the end, with the SupExt*, Gen* and ExtMath helpers creating entities and doing the
' math. Several commands keep their last options under the "ToolPac" registry key and offer them
' as defaults the next time.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Module DrawCmdUtils

    ' pass 5/1/2019
    Public Sub BezierSpline()

        ' Draws one cubic Bézier span from four picks: start point, start handle, end point and
        ' end handle. Each prompt is nested inside the success of the one before, so cancelling
        ' any of the four returns before a transaction is opened and the drawing stays unchanged.
        Dim edt As Editor = SupExtEditor.ActEdt()
        SupExtEditor.SetCommandHelp(edt, "")

        Dim pt1 As EntitySupport.PointX
        If AcdApp.PmtGetPoint("DS> Beginning Point: ", Nothing, pt1, False, False) Then
            Dim pt2 As EntitySupport.PointX
            If AcdApp.PmtGetPoint("DS> Beginning Reference: ", pt1, pt2, True, False) Then
                Dim pt3 As EntitySupport.PointX
                If AcdApp.PmtGetPoint("DS> Ending Point: ", Nothing, pt3, False, False) Then
                    Dim pt4 As EntitySupport.PointX
                    If AcdApp.PmtGetPoint("DS> Ending Reference: ", pt3, pt4, True, False) Then

                        Dim oDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
                        Using oTrs As Transaction = oDbs.TransactionManager.StartTransaction()

                            Dim oBltId As ObjectId = oDbs.BlockTableId
                            Dim oBlt As BlockTable = oBltId.GetObject(OpenMode.ForWrite)

                            ' Control points must be in curve order: start, start handle, end
                            ' handle, end. pt3 is the end point and pt4 its handle, so pt4 is
                            ' added before pt3; exchanging them would make the curve finish on the
                            ' handle instead of the end point.
                            Dim ptc As New Point3dCollection
                            ptc.Add(GenTypeDef.XYZ2P3D(pt1))
                            ptc.Add(GenTypeDef.XYZ2P3D(pt2))
                            ptc.Add(GenTypeDef.XYZ2P3D(pt4))
                            ptc.Add(GenTypeDef.XYZ2P3D(pt3))

                            ' With degree 3 and four control points the spline needs eight knots.
                            ' Repeating 0 and 1 four times clamps the curve, so it passes through
                            ' the first and last control points and leaves them tangent to the
                            ' handle lines, giving exactly one Bézier span over the parameter
                            ' range 0 to 1.
                            Dim knt As New DoubleCollection({0, 0, 0, 0, 1, 1, 1, 1})

                            ' The first False after the degree makes the spline non-rational, so
                            ' no weights are needed and ptw stays empty; the two trailing zeros
                            ' are the fit and knot tolerances.
                            Dim ptw As New DoubleCollection
                            Dim bzr As New Spline(3, False, False, False, ptc, knt, ptw, 0.0, 0.0)
                            bzr.SetDatabaseDefaults(oDbs)
                            ' The spline goes into whatever space ActSpc returns, not into a block
                            ' table record opened in this transaction.
                            SupExtEditor.ActSpc().AppendEntity(bzr)
                            oTrs.AddNewlyCreatedDBObject(bzr, True)
                            oTrs.Commit()
                        End Using
                    End If
                End If
            End If
        End If
    End Sub

    ' pass 8/22/2018
    Public Sub BoundBox()

        ' Draws a closed rectangle around each selected entity's geometric extents, or a box solid
        ' of that size when Cube is chosen. Each new object is placed in the same block table
        ' record as its source and copies its common properties, such as layer and color.
        Dim edt As Editor = SupExtEditor.ActEdt()
        SupExtEditor.SetCommandHelp(edt, "")

        Dim regPmt$ = "DrwBndBox"

        ' select entities
        Dim oTvs As New List(Of TypedValue)()
        oTvs.Add(New TypedValue(CInt(DxfCode.Operator), "*"))
        Dim oFlt As New SelectionFilter(oTvs.ToArray())
        Dim selRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(oFlt)
        If selRes.Status <> PromptStatus.OK Then Exit Sub

        ' bounding mode
        Dim pKeyOpts As New PromptKeywordOptions(vbCrLf + "DS> Bounding:")
        pKeyOpts.Keywords.Add("Box")
        pKeyOpts.Keywords.Add("Cube")
        ' The last keyword used is read from the registry as the default and written back only
        ' after the prompt returns OK, so cancelling keeps the previous choice.
        pKeyOpts.Keywords.Default = GenRegistry.RegGetValue("ToolPac", regPmt, "PriOpt", "Box")
        Dim pKeyRes As PromptResult = SupExtEditor.ActEdt().GetKeywords(pKeyOpts)
        If pKeyRes.Status <> PromptStatus.OK Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", regPmt, "PriOpt", pKeyRes.StringResult)

        ' generate new entities
        Dim opt As New List(Of ObjectId)(selRes.Value.GetObjectIds)
        Using tr As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()

            For Each curId As ObjectId In opt

                Dim curEnt As Entity = curId.GetObject(OpenMode.ForRead)
                ' For extents from (0,0,2) to (4,3,5), the rectangle is built from the 2D corner
                ' points of the extents and then lifted to the minimum Z, so it lies flat at
                ' elevation 2 and spans (0,0) to (4,3).
                Dim ovr As Extents3d = curEnt.GeometricExtents
                ' The owner is opened for write because the new shape is appended beside its
                ' source. An entity inside a block definition or on a layout therefore gets its
                ' box there, not in the active space.
                Dim btr As BlockTableRecord = curEnt.BlockId.GetObject(OpenMode.ForWrite)

                ' create polyline
                Dim pl As Polyline = SupExtPoint3d.ToPolyline(SupExtExtents3d.Points2D(ovr, False))
                pl.SetPropertiesFrom(curEnt)
                pl.Elevation = ovr.MinPoint.Z
                pl.Closed = True
                btr.AppendEntity(pl)
                tr.AddNewlyCreatedDBObject(pl, True)

                ' create cube if requested
                If pKeyRes.StringResult = "Cube" Then
                    Dim reg As Region = SupExtBlockRec.AddRegion(btr, SupExtObjectId.ToList(pl.ObjectId))
                    Dim sld As New Solid3d()
                    sld.Extrude(reg, SupExtExtents3d.Thickness(ovr), 0.0)
                    btr.AppendEntity(sld)
                    tr.AddNewlyCreatedDBObject(sld, True)
                    reg.Erase()
                    pl.Erase()
                End If

            Next
            ' All boxes share one transaction. If any entity throws while its extents are read or
            ' its shape is built, the Using block disposes the transaction uncommitted and none of
            ' the boxes are kept.
            tr.Commit()
        End Using
    End Sub

    ' pass 8/22/2018
    Public Sub BoundCenter()

        ' Places one point entity at the center that SupExtExtents3d.Center reports for each
        ' selected entity's geometric extents.
        Dim edt As Editor = SupExtEditor.ActEdt()
        SupExtEditor.SetCommandHelp(edt, "")

        ' select entities
        Dim oTvs As New List(Of TypedValue)()
        oTvs.Add(New TypedValue(CInt(DxfCode.Operator), "*"))
        Dim oFlt As New SelectionFilter(oTvs.ToArray())
        Dim selRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(oFlt)
        If selRes.Status <> PromptStatus.OK Then Exit Sub

        ' generate new entities
        Dim opt As New List(Of ObjectId)(selRes.Value.GetObjectIds)
        Using tr As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()

            For Each curId As ObjectId In opt
                ' create point
                Dim curEnt As Entity = curId.GetObject(OpenMode.ForRead)
                ' Unlike BoundBox, the point is added to the active space and not to the source's
                ' owner. It is reopened for write so that SetPropertiesFrom can copy the source's
                ' layer, color and other common properties onto it.
                Dim pnt As DBPoint = DirectCast(SupExtBlockRec.AddPoint(SupExtEditor.ActSpc(), SupExtExtents3d.Center(curEnt.GeometricExtents)).GetObject(OpenMode.ForWrite), DBPoint)
                pnt.SetPropertiesFrom(curEnt)
            Next
            tr.Commit()
        End Using

    End Sub

    ' pass 8/22/2018
    ' Buffer is called offset in other GIS
    Public Sub Buffer()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Builds an outline at a chosen distance around the vertices and segments of the selected
        ' objects. Each vertex gets a circle, and each pair of consecutive vertices a rectangle
        ' twice the distance wide. These temporary shapes become regions, are united into one
        ' region, and that region is turned back into polylines; the temporary shapes and the
        ' region are then erased, leaving only the outline polylines in model space.
        SupExtEditor.SetCommandHelp(edt, "")

        ' select entities
        SupExtEditor.EchoString(edt, "DS> Select Objects ...", True)
        Dim oTvs As New List(Of TypedValue)()
        oTvs.Add(New TypedValue(CInt(DxfCode.Operator), "*"))
        Dim oFlt As New SelectionFilter(oTvs.ToArray())
        Dim selRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(oFlt)
        If selRes.Status <> PromptStatus.OK Then Exit Sub

        ' get grapher distance
        Dim pntPmt$ = vbCrLf + "DS> Offset Distance:"
        Dim pnDst As New PromptDistanceOptions(pntPmt)
        ' The offset distance defaults to the current TEXTSIZE, so pressing Enter buffers by one
        ' text height.
        pnDst.DefaultValue = CDbl(Application.GetSystemVariable("TEXTSIZE"))
        Dim drOut As PromptDoubleResult = SupExtEditor.ActEdt().GetDistance(pnDst)
        If drOut.Status <> PromptStatus.OK Then Exit Sub

        ' generate new entities
        Dim lyrName As New List(Of ObjectId)

        Dim oDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using oTrs As Transaction = oDbs.TransactionManager.StartTransaction()

            ' Everything created here, the final outline included, goes to model space wherever
            ' the source objects live.
            Dim oBtr As BlockTableRecord = DirectCast(oTrs.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(oDbs), OpenMode.ForWrite), BlockTableRecord)

            For Each bfrId As ObjectId In selRes.Value.GetObjectIds
                ' ObjPointsGetX reads the vertices through the source entity's own database and
                ' this transaction, and the loop below walks them in the order returned.
                Dim vtcs As Point3dCollection = GenOther.ObjPointsGetX(DirectCast(oTrs.GetObject(bfrId, OpenMode.ForRead), Entity).Database, oTrs, bfrId, -1.0)
                ' prvPnt holds the previous vertex, and Point3d.Origin stands for "no previous
                ' vertex yet", so the first vertex only gets a circle and no connecting rectangle.
                Dim prvPnt As Point3d = Point3d.Origin
                For Each curPnt As Point3d In vtcs

                    ' segment vertex
                    Dim pSeg As New Polyline(2)
                    pSeg.SetDatabaseDefaults()
                    pSeg.AddVertexAt(0, New Point2d(curPnt.X - drOut.Value, curPnt.Y), 1, 0, 0)
                    pSeg.AddVertexAt(1, New Point2d(curPnt.X + drOut.Value, curPnt.Y), 1, 0, 0)
                    pSeg.Closed = True
                    oBtr.AppendEntity(pSeg)
                    oTrs.AddNewlyCreatedDBObject(pSeg, True)
                    lyrName.Add(pSeg.ObjectId)

                    ' interval line
                    If Not prvPnt.Equals(Point3d.Origin) Then
                        Dim pInt As New Polyline(4)
                        pInt.SetDatabaseDefaults()
                        ' The rectangle corners are the two segment ends pushed off at the segment
                        ' azimuth plus 270 and plus 90 degrees, which puts them d away on either
                        ' side. They are added in the order previous side A, current side A,
                        ' current side B, previous side B, so the outline goes round without
                        ' crossing itself.
                        Dim curAng As Double = GenMath.AzimuthX(GenTypeDef.P3D2XYZ(prvPnt), GenTypeDef.P3D2XYZ(curPnt))

                        pInt.AddVertexAt(0, GenTypeDef.XYZ2P2D(GenMath.PntPolarX(GenTypeDef.P3D2XYZ(prvPnt), curAng + 270, drOut.Value, Double.MinValue)), 0, 0, 0)
                        pInt.AddVertexAt(1, GenTypeDef.XYZ2P2D(GenMath.PntPolarX(GenTypeDef.P3D2XYZ(curPnt), curAng + 270, drOut.Value, Double.MinValue)), 0, 0, 0)
                        pInt.AddVertexAt(2, GenTypeDef.XYZ2P2D(GenMath.PntPolarX(GenTypeDef.P3D2XYZ(curPnt), curAng + 90, drOut.Value, Double.MinValue)), 0, 0, 0)
                        pInt.AddVertexAt(3, GenTypeDef.XYZ2P2D(GenMath.PntPolarX(GenTypeDef.P3D2XYZ(prvPnt), curAng + 90, drOut.Value, Double.MinValue)), 0, 0, 0)
                        pInt.Closed = True
                        oBtr.AppendEntity(pInt)
                        oTrs.AddNewlyCreatedDBObject(pInt, True)
                        lyrName.Add(pInt.ObjectId)
                    End If

                    ' reset for next
                    prvPnt = curPnt
                Next

            Next

            ' get curves
            Dim col1 As New DBObjectCollection
            For Each curId As ObjectId In lyrName
                Dim curCrv As Entity = oTrs.GetObject(curId, OpenMode.ForRead)
                col1.Add(curCrv)
            Next

            ' union of regions
            Dim col2 As DBObjectCollection = Region.CreateFromCurves(col1)
            Dim reg As Region = col2(0)
            reg.SetDatabaseDefaults()
            For cnt As Integer = 1 To col2.Count - 1
                reg.BooleanOperation(BooleanOperationType.BoolUnite, col2(cnt))
                DirectCast(col2(cnt), IDisposable).Dispose()
            Next

            ' add region
            oBtr.AppendEntity(reg)
            oTrs.AddNewlyCreatedDBObject(reg, True)

            ' erase the prv entity
            For Each curId As ObjectId In lyrName
                Dim curEnt As Entity = curId.GetObject(OpenMode.ForWrite)
                curEnt.Erase()
            Next

            ' convert to polyline
            Dim plys As DBObjectCollection = SupExtRegion.ToPolylines(reg)
            For Each ent As Entity In plys
                oBtr.AppendEntity(ent)
                oTrs.AddNewlyCreatedDBObject(ent, True)
            Next

            reg.Erase()
            oTrs.Commit()
        End Using

    End Sub

    ' pass 8/22/2018
    Public Sub Complement()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Adds the complementary arc of a picked arc: a copy on the same center and radius that
        ' covers the part of the circle the original leaves open, so that together the two arcs
        ' make a full circle.
        SupExtEditor.SetCommandHelp(edt, "")

        ' select object
        Dim pntEnt As New PromptEntityOptions(vbLf + "DS> Select Existing Arc:")
        ' SetRejectMessage has to be called before AddAllowedClass, which throws otherwise. The
        ' True passed to AddAllowedClass asks for an exact class match, so only Arc entities are
        ' accepted and other picks show the reject message.
        pntEnt.SetRejectMessage(vbLf + "DS> Selection Error !")
        pntEnt.AddAllowedClass(GetType(Arc), True)
        Dim entRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(pntEnt)
        If entRes.Status <> PromptStatus.OK Then Exit Sub

        Using trx As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            Dim blt As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)

            ' Clone makes an in-memory copy that keeps the source's layer, center and radius. The
            ' source is opened only for read and is left as it was.
            Dim arcCpy As Arc = DirectCast(entRes.ObjectId.GetObject(OpenMode.ForRead).Clone, Arc)
            With arcCpy
                ' An arc runs counterclockwise from StartAngle to EndAngle, so exchanging the two
                ' on the copy makes it sweep the rest of the circle. An arc from 0 to 90 degrees
                ' becomes one from 90 round to 0, which is 270 degrees long.
                GenSystem.SwapWith(.StartAngle, arcCpy.EndAngle)
            End With
            blt.AppendEntity(arcCpy)
            trx.AddNewlyCreatedDBObject(arcCpy, True)

            trx.Commit()
        End Using
    End Sub

    ' pass 8/22/2018
    Public Sub Concentric()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Draws a set of circles around one center, with radii that grow by a fixed step.
        SupExtEditor.SetCommandHelp(edt, "")

        ' center
        Dim pntPt1 As New PromptPointOptions(vbCrLf + "DS> Center Point:")
        Dim ptrPt1 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt1)
        If ptrPt1.Status <> PromptStatus.OK Then Exit Sub

        ' radius
        Dim pntRad As New PromptDistanceOptions(vbCrLf + "DS> Radius of First:")
        ' The first radius is measured from the picked center, so the user sees a rubber band from
        ' it while picking.
        pntRad.BasePoint = ptrPt1.Value
        pntRad.UseBasePoint = True
        Dim pdrRad As PromptDoubleResult = SupExtEditor.ActEdt().GetDistance(pntRad)
        If pdrRad.Status <> PromptStatus.OK Then Exit Sub

        ' number
        Dim pntNum As New PromptIntegerOptions(vbCrLf + "DS> Number of Circles:")
        Dim pirNum As PromptIntegerResult = SupExtEditor.ActEdt().GetInteger(pntNum)
        If pirNum.Status <> PromptStatus.OK Then Exit Sub

        ' disstance between
        Dim pntDst As New PromptDistanceOptions(vbCrLf + "DS> Distance Between:")
        Dim pdrDst As PromptDoubleResult = SupExtEditor.ActEdt().GetDistance(pntDst)
        If pdrDst.Status <> PromptStatus.OK Then Exit Sub

        ' generate new entities
        Dim dblRad As Double = pdrRad.Value
        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            ' The radius is increased after each circle, so the first circle uses the picked
            ' radius. A radius of 2, a step of 0.5 and 3 circles give radii 2, 2.5 and 3. A count
            ' of zero or less draws nothing, and the empty transaction is still committed.
            For cnt As Integer = 1 To pirNum.Value
                SupExtBlockRec.AddCircle(SupExtEditor.ActSpc(), ptrPt1.Value, dblRad)
                dblRad += pdrDst.Value
            Next
            oTrs.Commit()
        End Using

    End Sub

    ' pass 8/22/2018
    Public Sub CoordLabel()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Places an ordinate dimension at a picked point and replaces its text with the point's
        ' coordinates, in 2D, 3D or elevation-only form.
        SupExtEditor.SetCommandHelp(edt, "")

        ' label option
        Dim pntOpt As New PromptKeywordOptions(vbCrLf + "DS> Label Option:")
        pntOpt.Keywords.Add("2dimensions")
        pntOpt.Keywords.Add("3dimensions")
        pntOpt.Keywords.Add("Elevation")
        ' The option is read from and saved to the registry under DrwLabXyz, but it is saved only
        ' after the keyword prompt succeeds.
        pntOpt.Keywords.Default = GenRegistry.RegGetValue("ToolPac", "DrwLabXyz", "PriOpt", "Elevation")
        Dim ptrOpt As PromptResult = SupExtEditor.ActEdt().GetKeywords(pntOpt)
        If ptrOpt.Status <> PromptStatus.OK Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", "DrwLabXyz", "PriOpt", ptrOpt.StringResult)

        ' select coordinate
        Dim pntCrd As New PromptPointOptions(vbCrLf + "DS> Coordinate Point:")
        Dim ptrCrd As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntCrd)
        If ptrCrd.Status <> PromptStatus.OK Then Exit Sub

        ' select label base point
        Dim pntBase As New PromptPointOptions(vbCrLf + "DS> Label Point:")
        pntBase.UseBasePoint = True
        pntBase.BasePoint = ptrCrd.Value
        Dim ptrBase As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntBase)
        If ptrBase.Status <> PromptStatus.OK Then Exit Sub

        Dim ordVal$ = ""
        ' The format string is fixed-point with as many decimals as Decimals reports for the
        ' editor. With 3 decimals it becomes "F3", which turns 1234.5678 into "1234.568".
        Dim formatString$ = "F" + SupExtEditor.Decimals(SupExtEditor.ActEdt()).ToString()
        ' Only the first character of the keyword is tested, which is enough to tell the three
        ' options apart because they start with 2, 3 and E.
        If ptrOpt.StringResult.StartsWith("2") Then
            ordVal = String.Format("X:{0}  Y:{1}", ptrCrd.Value.X.ToString(formatString), ptrCrd.Value.Y.ToString(formatString))
        ElseIf ptrOpt.StringResult.StartsWith("3") Then
            ordVal = String.Format("X:{0}  Y:{1}  Z:{2}", ptrCrd.Value.X.ToString(formatString), ptrCrd.Value.Y.ToString(formatString), ptrCrd.Value.Z.ToString(formatString))
        ElseIf ptrOpt.StringResult.StartsWith("E") Then
            ordVal = String.Format("Z:{0}", ptrCrd.Value.Z.ToString(formatString))
        End If

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            ' The ordinate dimension runs from the coordinate point to the label point in the
            ' active space, with ordVal as its text override.
            SupExtBlockRec.AddDimOrd(SupExtEditor.ActSpc(), ptrCrd.Value, ptrBase.Value, ordVal)
            oTrs.Commit()
        End Using

    End Sub

    ' pass 8/22/2018
    Public Sub Fractional()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Draws a line from the first point toward the second that stops at a fraction of the way,
        ' given as an integer numerator and denominator.
        SupExtEditor.SetCommandHelp(edt, "")

        Dim pntPt1 As New PromptPointOptions(vbCrLf + "DS> First Point:")
        Dim ptrPt1 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt1)
        If ptrPt1.Status <> PromptStatus.OK Then Exit Sub

        Dim pntPt2 As New PromptPointOptions(vbCrLf + "DS> Second Point:")
        pntPt2.BasePoint = ptrPt1.Value
        pntPt2.UseBasePoint = True
        Dim ptrPt2 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt2)
        If ptrPt2.Status <> PromptStatus.OK Then Exit Sub

        Dim pntNum As New PromptIntegerOptions(vbCrLf + "DS> Integer Numerator:")
        Dim pirNum As PromptIntegerResult = SupExtEditor.ActEdt().GetInteger(pntNum)
        If pirNum.Status <> PromptStatus.OK Then Exit Sub

        Dim pntDen As New PromptIntegerOptions(vbCrLf + "DS> Integer Denominator:")
        Dim pirDen As PromptIntegerResult = SupExtEditor.ActEdt().GetInteger(pntDen)
        If pirDen.Status <> PromptStatus.OK Then Exit Sub

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            Dim dblDst As Double = ExtMath.Distance(ptrPt1.Value, ptrPt2.Value, False)
            ' Both integers are converted to Double and divided by DivideBy, so 3 and 4 give 0.75.
            ' That ratio is passed to PartWayTo, and the line ends at the point it returns.
            Dim dblFrc As Double = GenDouble.DivideBy(GenInteger.ToDouble(pirNum.Value), GenInteger.ToDouble(pirDen.Value))
            Dim fracPt As Point3d = SupExtPoint3d.PartWayTo(ptrPt1.Value, ptrPt2.Value, dblFrc)
            SupExtBlockRec.AddLine(SupExtEditor.ActSpc(), ptrPt1.Value, fracPt)
            oTrs.Commit()
        End Using

    End Sub

    ' pass 2/14/2020
    Public Sub LabelCoord()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Labels a picked point with its northing and easting as an ordinate dimension text,
        ' northing first.
        SupExtEditor.SetCommandHelp(edt, "")

        ' prompt for first vertex
        Dim pntPt1 As New PromptPointOptions(vbCrLf + "DS> Coordinate Point:")
        Dim ptrPt1 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt1)
        If ptrPt1.Status <> PromptStatus.OK Then Exit Sub

        ' prompt for text base point
        Dim pntPt2 As New PromptPointOptions(vbCrLf + "DS> Label Point:")
        pntPt2.UseBasePoint = True
        pntPt2.BasePoint = ptrPt1.Value
        Dim ptrPt2 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt2)
        If ptrPt2.Status <> PromptStatus.OK Then Exit Sub

        ' ordinate value
        Dim ordInst$ = ""
        ' "\P" is the MText paragraph break, so the label reads "N:" plus Y on the first line and
        ' "E:" plus X on the second. Both use fixed-point with the editor's decimal count; with 2
        ' decimals, point (250.5,1000) gives "N:1000.00" over "E:250.50".
        ordInst += "N:" + ptrPt1.Value.Y.ToString("F" & SupExtEditor.Decimals(SupExtEditor.ActEdt()))
        ordInst += "\P"
        ordInst += "E:" + ptrPt1.Value.X.ToString("F" & SupExtEditor.Decimals(SupExtEditor.ActEdt()))

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            SupExtBlockRec.AddDimOrd(SupExtEditor.ActSpc(), ptrPt1.Value, ptrPt2.Value, ordInst)
            oTrs.Commit()
        End Using
    End Sub

    Public Sub LabelDirDis(LabOpt As String)

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Labels the picked segment of a curve with its direction on one side and its length on
        ' the other, as two MText objects centered on the segment midpoint. LabOpt "B" selects the
        ' FmtBearing text; any other value selects the FmtDmsAng text.
        SupExtEditor.SetCommandHelp(edt, "")

        ' select polyline
        Dim pntSeg As New PromptEntityOptions(vbCrLf + "DS> Select Segment to Label:")
        Dim entRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(pntSeg)
        If entRes.Status <> PromptStatus.OK Then Exit Sub

        ' The segment is recovered with object snaps. Nearest gives a point on the curve under the
        ' pick, and from that point the midpoint and an endpoint of the same segment are snapped.
        Dim ptr1 As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt(), entRes.PickedPoint, "_nea", True)
        Dim ptr2 As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt(), ptr1, "_mid", True)
        Dim ptr3 As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt(), ptr1, "_end", True)

        ' The far endpoint is found by going from the snapped endpoint through the midpoint for
        ' twice their distance. End (0,0) and mid (5,0) give ptr4 at (10,0), and the segment
        ' length dblDst is 10.
        Dim ptr4 As Point3d = ExtMath.PntPolar(ptr3, ExtMath.Azimuth(ptr3, ptr2), ExtMath.Distance(ptr3, ptr2, False) * 2, Double.MinValue)
        Dim dblBrg As Double = ExtMath.Azimuth(ptr4, ptr3)
        Dim dblDst As Double = ExtMath.Distance(ptr4, ptr3, False)

        Dim decPts As Integer = SupExtEditor.Decimals(SupExtEditor.ActEdt())
        ' strBrg receives the FmtDmsAng text and strDms the FmtBearing text. The IIf below chooses
        ' between them by LabOpt, so the variable names do not decide which format is shown.
        Dim strBrg As String = GenFormat.FmtDmsAng(dblBrg, 0)
        Dim strDms As String = GenFormat.FmtBearing(dblBrg, 0, 0)
        Dim strDst As String = dblDst.ToString("F" & decPts)

        ' TEXTSIZE sets the spacing. Each text sits 0.35 text heights from the midpoint on
        ' opposite sides of the segment, at azimuth plus 270 and plus 90. Both are rotated to the
        ' math angle from ptr4 to ptr3, so they read along the segment, and their BottomCenter and
        ' TopCenter attachments make them grow away from it.
        Dim dblTxt As Double = CDbl(Application.GetSystemVariable("TEXTSIZE"))
        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            Dim ObjBlt As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)

            SupExtBlockRec.AddMtext(ObjBlt, ExtMath.PntPolar(ptr2, dblBrg + 270, dblTxt * 0.35, Double.MinValue), ExtMath.AngleMath(ptr4, ptr3), AttachmentPoint.BottomCenter, CStr(IIf((LabOpt = "B"), strDms, strBrg)))
            SupExtBlockRec.AddMtext(ObjBlt, ExtMath.PntPolar(ptr2, dblBrg + 90, dblTxt * 0.35, Double.MinValue), ExtMath.AngleMath(ptr4, ptr3), AttachmentPoint.TopCenter, strDst)

            oTrs.Commit()
        End Using

    End Sub

    ' pass 8/22/2018
    ' https://forums.autodesk.com/t5/net/measuring-distances-dinamically-with-grip/td-p/4057608
    Public Sub LabelDisObj()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' For each selected linear object, measures the picked point's station along that object
        ' and its offset from it. It then draws an aligned dimension from the point to its foot on
        ' the object, with text showing both values.
        SupExtEditor.SetCommandHelp(edt, "")

        Dim pntF As New PromptPointOptions(vbCrLf & "DS> Point to measure from:")
        Dim ptrF As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntF)
        If ptrF.Status <> PromptStatus.OK Then Exit Sub

        Dim tvs As New List(Of TypedValue)()
        tvs.Add(New TypedValue(CInt(DxfCode.Operator), "*"))
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Select Linear Objects ...", True)
        Dim selFtr As New SelectionFilter(tvs.ToArray())
        Dim psrSel As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(selFtr)
        If psrSel.Status <> PromptStatus.OK Then Exit Sub
        Dim selIds As New List(Of ObjectId)(psrSel.Value.GetObjectIds)

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()

            For Each selId As ObjectId In selIds
                Dim curEnt As Entity = selId.GetObject(OpenMode.ForRead)
                If SupExtEntity.IsLinear(curEnt) Then
                    Dim pCrv As Curve = DirectCast(curEnt, Curve)
                    ' GetClosestPointTo with extend True projects onto the curve as if it
                    ' continued past its ends, so a point beyond the end still gets a foot.
                    Dim prjPt As Point3d = pCrv.GetClosestPointTo(ptrF.Value, True)
                    ' The station is the distance along the curve from its start to the foot.
                    Dim dblDst As Double = pCrv.GetDistAtPoint(prjPt)
                    ' The text is "D:" plus the station in N3 format (three decimals, with the
                    ' current culture's digit grouping), then a paragraph break and "O:<>". The
                    ' dimension replaces <> with its own measured length, which is the offset.
                    Dim strTxt As String = "D:" + dblDst.ToString("N3") + "\PO:<>"
                    Dim dimOrg As AlignedDimension = SupExtBlockRec.AddDimAli(SupExtEditor.ActSpc(), ptrF.Value, prjPt, strTxt)
                    ' Dimse1 and Dimse2 suppress both extension lines, so only the dimension line
                    ' between point and foot and its text remain.
                    dimOrg.Dimse1 = True
                    dimOrg.Dimse2 = True
                Else
                    ' A non-linear object is reported by its id and skipped, and the rest of the
                    ' selection is still labelled in the same transaction.
                    SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Selected Object [" + SupExtObjectId.AsString(selId) + "] Not Linear !!!", True)
                End If
            Next
            oTrs.Commit()
        End Using

    End Sub

    Public Sub LabelDisOff()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Does the same station and offset labelling as LabelDisObj, but uses one picked linear
        ' object as the baseline. The measured points are the insertion points of selected block
        ' references and the positions of selected point entities.
        SupExtEditor.SetCommandHelp(edt, "")

        ' select entity
        Dim pntEnt As New PromptEntityOptions(vbCrLf + "DS> Select Linear Object:")
        Dim entRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(pntEnt)
        If entRes.Status <> PromptStatus.OK Then Exit Sub

        ' select objects
        Dim tvs As New List(Of TypedValue)()
        ' DxfCode.Start filters on the entity type name, so only INSERT (block references) and
        ' POINT entities can be selected.
        tvs.Add(New TypedValue(CInt(DxfCode.Start), "INSERT,POINT"))
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Select Nodal Objects ...", True)
        Dim selFtr As New SelectionFilter(tvs.ToArray())
        Dim psrSel As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(selFtr)
        If psrSel.Status <> PromptStatus.OK Then Exit Sub
        Dim selIds As New List(Of ObjectId)(psrSel.Value.GetObjectIds)

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()

            Dim bfrEnt As Entity = entRes.ObjectId.GetObject(OpenMode.ForRead)
            If SupExtEntity.IsLinear(bfrEnt) Then
                Dim bfrCrv As Curve = bfrEnt
                For Each selId As ObjectId In selIds
                    ' ptF starts as a default point and is reassigned only for block references
                    ' and points. SupExtPoint3d.IsValid then decides whether a label is drawn for
                    ' it.
                    Dim ptF As Point3d = New Point3d
                    Dim curEnt As Entity = selId.GetObject(OpenMode.ForRead)
                    If TypeOf curEnt Is BlockReference Then
                        ptF = DirectCast(curEnt, BlockReference).Position
                    ElseIf TypeOf curEnt Is DBPoint Then
                        ptF = DirectCast(curEnt, DBPoint).Position
                    End If

                    If SupExtPoint3d.IsValid(ptF) Then
                        Dim prjPt As Point3d = bfrCrv.GetClosestPointTo(ptF, True)
                        Dim dblDst As Double = bfrCrv.GetDistAtPoint(prjPt)
                        Dim strTxt As String = "D:" + dblDst.ToString("N3") + "\PO:<>"
                        Dim dimOrg As AlignedDimension = SupExtBlockRec.AddDimAli(SupExtEditor.ActSpc(), ptF, prjPt, strTxt)
                        dimOrg.Dimse1 = True
                        dimOrg.Dimse2 = True
                    End If
                Next
            Else
                ' If the baseline is not linear, no labels are drawn, and the transaction commits
                ' with nothing changed.
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Selected Object Not Linear !!!", True)
            End If

            oTrs.Commit()
        End Using

    End Sub

    Public Sub LabelDistance()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Labels a picked line or polyline segment with an aligned dimension whose lines are all
        ' suppressed, so that only the length text shows.
        SupExtEditor.SetCommandHelp(edt, "")

        ' always DIMTAD above
        Dim dimtad% = CInt(Application.GetSystemVariable("DIMTAD"))
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> DIMTAD 1=Above, 4=Below, Current=" & dimtad, True)

        ' select segment
        Dim pntPmt As New PromptEntityOptions(vbLf + "DS> Select Segment to Label:")
        ' SetRejectMessage must come before AddAllowedClass. The True flags ask for exact matches
        ' on each of the four curve classes.
        pntPmt.SetRejectMessage(vbLf + "DS> Selection Error !")
        pntPmt.AddAllowedClass(GetType(Line), True)
        pntPmt.AddAllowedClass(GetType(Polyline), True)
        pntPmt.AddAllowedClass(GetType(Polyline2d), True)
        pntPmt.AddAllowedClass(GetType(Polyline3d), True)

        Dim entSel As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(pntPmt)
        If entSel.Status <> PromptStatus.OK Then Exit Sub

        ' END and MID snaps taken at the same pick give an endpoint and the midpoint of the picked
        ' segment.
        Dim pt1 As Point3d = SupExtEditor.ActEdt().Snap("_END", entSel.PickedPoint)
        Dim pt2 As Point3d = SupExtEditor.ActEdt().Snap("_MID", entSel.PickedPoint)
        ' A factor of 2.0 is passed to PartWayTo from the endpoint toward the midpoint to get the
        ' far endpoint, so the dimension spans the whole segment and "<>" shows its measured
        ' length.
        Dim pt3 As Point3d = SupExtPoint3d.PartWayTo(pt1, pt2, 2.0)

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            Dim oDim As AlignedDimension = SupExtBlockRec.AddDimAli(SupExtEditor.ActSpc(), pt1, pt3, "<>")
            ' Dimsd1 and Dimsd2 suppress the dimension lines and Dimse1 and Dimse2 the extension
            ' lines. Dimtih and Dimtoh set to False keep the text aligned with the dimension
            ' instead of horizontal.
            oDim.Dimsd1 = True
            oDim.Dimsd2 = True
            oDim.Dimse1 = True
            oDim.Dimse2 = True
            oDim.Dimtih = False
            oDim.Dimtoh = False
            oDim.Dimtad = SupExtDatabase.ActDbs().Dimtad
            oTrs.Commit()
        End Using

    End Sub

    ' 2/5/2020
    Public Sub LabelProperties()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Keeps a list of field templates in the registry and uses a chosen one to label objects
        ' with live field text. Choice 0 adds or replaces a template; choices 1 to n label one
        ' object after another until Enter or Escape.
        SupExtEditor.SetCommandHelp(edt, "")

        Dim regCmd$ = "DrwLabPrp"
        Dim regFld$ = "AppFldLst"

        ' Templates load from the AppFldLst registry key as name-to-expression pairs sorted by
        ' name. Area and Length are added when missing, and each template holds the OBJECTID
        ' placeholder that is later replaced by the labelled object's id.
        Dim dicFields As SortedDictionary(Of String, String) = GenRegistry.RegDictionary("ToolPac", regFld)
        ' add some defaults
        If Not dicFields.ContainsKey("Area") Then dicFields.Add("Area", "%<\AcObjProp Object(%<\_ObjId OBJECTID>%).Area>%")
        If Not dicFields.ContainsKey("Length") Then dicFields.Add("Length", "%<\AcObjProp Object(%<\_ObjId OBJECTID>%).Length>%")

        ' The menu shows 0 for Add/Edit and then numbers the templates from 1 in sorted key order.
        ' With only the defaults this gives 1 for Area and 2 for Length.
        Dim dicCnt As Integer = 1
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), vbCrLf, True)
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "0. Add/Edit", True)
        For Each frmKvp As KeyValuePair(Of String, String) In dicFields
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), dicCnt.ToString & ". " & frmKvp.Key, True)
            dicCnt += 1
        Next
        ' KeyInd holds the last choice. If it is larger than the current template count, the
        ' default falls back to 1.
        Dim keyInd As Integer = CInt(GenRegistry.RegGetValue("ToolPac", regCmd, "KeyInd", 1))

        Dim pntPmt As New PromptIntegerOptions(vbCrLf + "DS> Process Field: ")
        pntPmt.DefaultValue = CInt(IIf(keyInd <= dicFields.Count, keyInd, 1))
        Dim pirSel As PromptIntegerResult = SupExtEditor.ActEdt().GetInteger(pntPmt)
        If pirSel.Status <> PromptStatus.OK Then Exit Sub
        ' An out-of-range number exits before anything is written back to the registry.
        If pirSel.Value < 0 OrElse pirSel.Value > dicFields.Count Then Exit Sub

        If pirSel.Value = 0 Then
            ' add a new one
            Dim pntFld As String = InputBox("Field Expression:", "Add/Edit Property", "", -1, -1)
            pntFld = pntFld.Trim
            If GenStrings.IsValid(pntFld) Then
                Dim fldNam As String = GenStrings.Extract(pntFld, "%).", " ")
                Dim pntNam As String = GenStrings.Extract(pntFld, "ObjId ", ">%")
                pntFld = pntFld.Replace(pntNam, "OBJECTID")
                If Not dicFields.ContainsKey(fldNam) Then
                    dicFields.Add(fldNam, pntFld)
                Else
                    dicFields(fldNam) = pntFld
                End If
            End If
        Else
            ' add label to drawing
            Dim dicFrms As Dictionary(Of String, String) = SupGenDictionary.ToDictionary(dicFields)
            ' The chosen number minus one indexes the key list of the converted dictionary, which
            ' gives the template name. The name and its template are echoed before labelling
            ' starts.
            Dim arrKeys As New List(Of String)(dicFrms.Keys)
            Dim selFld As String = arrKeys(pirSel.Value - 1)
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Field: " + selFld, True)
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Template: " + dicFields(selFld), True)
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), StrDup(65, "-"), True)

            Dim selTmp As String = dicFields(selFld)
            Dim donDun As Boolean = False
            ' Each successful pick asks for a label point and adds one MText. If the label point
            ' prompt is cancelled, the loop just goes back to the object prompt. Enter, allowed by
            ' AllowNone, or Escape ends the loop; any other status asks again.
            While Not donDun
                Dim pntEnt As New PromptEntityOptions(vbCrLf + "DS> Select Object to Label:")
                pntEnt.AllowNone = True
                Dim entRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(pntEnt)
                If entRes.Status = PromptStatus.OK Then
                    Dim pntBase As New PromptPointOptions(vbCrLf + "DS> Pick Label Point:")
                    Dim ptrBase As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntBase)
                    If ptrBase.Status = PromptStatus.OK Then
                        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
                            ' The MText is first created in model space with the placeholder
                            ' "???", middle-center attached and unrotated. It is then reopened and
                            ' its contents set as a field with OBJECTID replaced by the picked
                            ' entity's id string, so the field tracks that object.
                            Dim oTxtId As ObjectId = SupExtBlockRec.AddMtext(SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite), ptrBase.Value, 0, AttachmentPoint.MiddleCenter, "???")
                            Dim oTxt As MText = oTxtId.GetObject(OpenMode.ForWrite)
                            SupExtText.SetTextAsField(oTxt, selTmp.Replace("OBJECTID", SupExtObjectId.AsString(entRes.ObjectId)))
                            oTrs.Commit()
                        End Using
                    End If
                ElseIf entRes.Status = PromptStatus.None Or entRes.Status = PromptStatus.Cancel Then
                    donDun = True
                End If
            End While
        End If

        ' resave dic to registry
        GenRegistry.RegPutValue("ToolPac", regCmd, "KeyInd", pirSel.Value)
        For Each frmKvp As KeyValuePair(Of String, String) In dicFields
            GenRegistry.RegPutValue("ToolPac", regFld, frmKvp.Key, frmKvp.Value)
        Next

    End Sub

    ' pass 8/22/2018
    Public Sub LeaderBasic()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Draws a multileader in the active space from the start point to the end point, with
        ' empty text.
        SupExtEditor.SetCommandHelp(edt, "")

        ' prompt for first vertex
        Dim pntPt1 As New PromptPointOptions(vbCrLf + "DS> Leader Start Point:")
        Dim ptrPt1 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt1)
        If ptrPt1.Status <> PromptStatus.OK Then Exit Sub

        ' prompt for text base point
        Dim pntPt2 As New PromptPointOptions(vbCrLf + "DS> Leader End Point:")
        pntPt2.UseBasePoint = True
        pntPt2.BasePoint = ptrPt1.Value
        Dim ptrPt2 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt2)
        If ptrPt2.Status <> PromptStatus.OK Then Exit Sub

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            SupExtBlockRec.AddMleader(SupExtEditor.ActSpc(), ptrPt1.Value, ptrPt2.Value, "")
            oTrs.Commit()
        End Using

    End Sub

    Public Sub LeaderCoordAdd()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Draws a multileader from a picked point to a label point, with the point's coordinates
        ' as its text. The prefixes come from the registry values LeaPrx for X and LeaPry for Y,
        ' defaulting to "E:" and "N:".
        SupExtEditor.SetCommandHelp(edt, "")

        ' select coordinate
        Dim pntCrd As New PromptPointOptions(vbCrLf + "DS> Coordinate Point:")
        Dim ptrCrd As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntCrd)
        If ptrCrd.Status <> PromptStatus.OK Then Exit Sub

        ' select label base point
        Dim pntBase As New PromptPointOptions(vbCrLf + "DS> Label Point:")
        pntBase.UseBasePoint = True
        pntBase.BasePoint = ptrCrd.Value
        Dim ptrBase As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntBase)
        If ptrBase.Status <> PromptStatus.OK Then Exit Sub

        Dim ordVal$ = ""

        Dim leaPrx$ = GenRegistry.RegGetValue("ToolPac", "AppGenSet", "LeaPrx", "E:")
        Dim leaPry$ = GenRegistry.RegGetValue("ToolPac", "AppGenSet", "LeaPry", "N:")
        ' With the default prefixes the northing goes first: point (200,500) with 3 decimals gives
        ' "N:500.000" over "E:200.000". Any other prefix pair puts X first, so "X:" and "Y:" give
        ' "X:200.000" over "Y:500.000".
        If leaPry.StartsWith("N") AndAlso leaPrx.StartsWith("E") Then
            ordVal += leaPry + ptrCrd.Value.Y.ToString("F" & SupExtEditor.Decimals(SupExtEditor.ActEdt()))
            ordVal += "\P"
            ordVal += leaPrx + ptrCrd.Value.X.ToString("F" & SupExtEditor.Decimals(SupExtEditor.ActEdt()))
        Else
            ordVal += leaPrx + ptrCrd.Value.X.ToString("F" & SupExtEditor.Decimals(SupExtEditor.ActEdt()))
            ordVal += "\P"
            ordVal += leaPry + ptrCrd.Value.Y.ToString("F" & SupExtEditor.Decimals(SupExtEditor.ActEdt()))
        End If

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            ' This leader goes to model space, unlike LeaderBasic, which uses the active space.
            SupExtBlockRec.AddMleader(SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite), ptrCrd.Value, ptrBase.Value, ordVal)
            oTrs.Commit()
        End Using

    End Sub

    Public Sub LeaderCoordUpd()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Rewrites the text of selected dimensions, leaders and multileaders with the coordinates
        ' of their anchor point. It uses the same prefix and line-order rules as LeaderCoordAdd,
        ' so labels can be refreshed after their anchors have moved.
        SupExtEditor.SetCommandHelp(edt, "")

        ' select order lead
        Dim tvs As New List(Of TypedValue)()
        ' The filter matches the entity type names, so only these three kinds can be selected; any
        ' other dimension type is let through but gets the default point.
        tvs.Add(New TypedValue(CInt(DxfCode.Start), "DIMENSION,LEADER,MULTILEADER"))
        Dim selFtr As New SelectionFilter(tvs.ToArray())
        Dim selPmt As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(selFtr)
        If selPmt.Status <> PromptStatus.OK Then Exit Sub

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()

            For Each oId As ObjectId In selPmt.Value.GetObjectIds
                ' Ordinate dimensions use their defining point, leaders their start point and multileaders
                ' their first vertex. Other dimensions leave the point at (0,0,0).
                Dim ptrCrd As Point3d = New Point3d
                ' The entity is opened for write because SetText changes its text in place.
                Dim curEnt As Entity = oId.GetObject(OpenMode.ForWrite)
                If TypeOf curEnt Is Dimension Then
                    Dim curDim As Dimension = DirectCast(curEnt, Dimension)
                    If TypeOf curDim Is OrdinateDimension Then
                        ptrCrd = DirectCast(curDim, OrdinateDimension).DefiningPoint
                    End If
                ElseIf TypeOf curEnt Is Leader Then
                    ptrCrd = DirectCast(curEnt, Leader).StartPoint
                ElseIf TypeOf curEnt Is MLeader Then
                    ptrCrd = DirectCast(curEnt, MLeader).GetFirstVertex(0)
                End If

                Dim ordVal$ = ""

                ' The prefixes are read again for every object, so all objects in one run share
                ' the same order and prefixes.
                Dim leaPrx$ = GenRegistry.RegGetValue("ToolPac", "AppGenSet", "LeaPrx", "E:")
                Dim leaPry$ = GenRegistry.RegGetValue("ToolPac", "AppGenSet", "LeaPry", "N:")
                If leaPry.StartsWith("N") AndAlso leaPrx.StartsWith("E") Then
                    ordVal += leaPry + ptrCrd.Y.ToString("F" & SupExtEditor.Decimals(SupExtEditor.ActEdt()))
                    ordVal += "\P"
                    ordVal += leaPrx + ptrCrd.X.ToString("F" & SupExtEditor.Decimals(SupExtEditor.ActEdt()))
                Else
                    ordVal += leaPrx + ptrCrd.X.ToString("F" & SupExtEditor.Decimals(SupExtEditor.ActEdt()))
                    ordVal += "\P"
                    ordVal += leaPry + ptrCrd.Y.ToString("F" & SupExtEditor.Decimals(SupExtEditor.ActEdt()))
                End If

                SupExtEntity.SetText(curEnt, ordVal)
            Next
            oTrs.Commit()
        End Using

    End Sub

    ' pass 2/19/2020
    Public Sub LeaderDist()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Draws a multileader from a picked point on a segment to a label point, with the segment
        ' length as its text. The length is found from object snaps in the same way as in
        ' LabelDirDis.
        SupExtEditor.SetCommandHelp(edt, "")

        ' select segment
        Dim pntSeg As New PromptEntityOptions(vbCrLf + "DS> Select Segment to Label:")
        Dim entSel As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(pntSeg)
        If entSel.Status <> PromptStatus.OK Then Exit Sub

        ' prompt for label base point
        Dim pntPt2 As New PromptPointOptions(vbCrLf + "DS> Label Point:")
        pntPt2.UseBasePoint = True
        ' The label prompt rubber-bands from the raw pick, which is also where the leader arrow is
        ' placed.
        pntPt2.BasePoint = entSel.PickedPoint
        Dim ptrPt2 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt2)
        If ptrPt2.Status <> PromptStatus.OK Then Exit Sub

        Dim ptr1 As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt(), entSel.PickedPoint, "_nea", True)
        Dim ptr2 As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt(), ptr1, "_mid", True)
        Dim ptr3 As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt(), ptr1, "_end", True)
        ' The far endpoint is the snapped endpoint extended through the midpoint for twice their
        ' distance, so end (0,0) and mid (3,4) give (6,8) and a length of 10.
        Dim ptr4 As Point3d = ExtMath.PntPolar(ptr3, ExtMath.Azimuth(ptr3, ptr2), ExtMath.Distance(ptr3, ptr2, False) * 2, Double.MinValue)
        Dim dblDst As Double = ExtMath.Distance(ptr4, ptr3, False)

        Dim strDst As String = dblDst.ToString("F" & SupExtEditor.Decimals(SupExtEditor.ActEdt()))

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            ' The leader starts at the raw picked point, not at the snapped nearest point.
            SupExtBlockRec.AddMleader(SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite), entSel.PickedPoint, ptrPt2.Value, strDst)
            oTrs.Commit()
        End Using

    End Sub

    ' pass 8/22/2018
    Public Sub LeaderSplined()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Works like LeaderText, but switches the finished multileader to a spline leader line.
        SupExtEditor.SetCommandHelp(edt, "")

        ' prompt for first vertex
        Dim pntPt1 As New PromptPointOptions(vbCrLf + "DS> Begin Point:")
        Dim ptrPt1 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt1)
        If ptrPt1.Status <> PromptStatus.OK Then Exit Sub

        ' prompt for text base point
        Dim pntPt2 As New PromptPointOptions(vbCrLf + "DS> End Point:")
        pntPt2.UseBasePoint = True
        pntPt2.BasePoint = ptrPt1.Value
        Dim ptrPt2 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt2)
        If ptrPt2.Status <> PromptStatus.OK Then Exit Sub

        Dim pntTxt As New PromptStringOptions(vbCrLf + "DS> Leader Text:")
        Dim penTxt As PromptResult = SupExtEditor.ActEdt().GetString(pntTxt)
        If penTxt.Status <> PromptStatus.OK Then Exit Sub

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            Dim mldId As ObjectId = SupExtBlockRec.AddMleader(SupExtEditor.ActSpc(), ptrPt1.Value, ptrPt2.Value, penTxt.StringResult)
            ' AddMleader returns an id, so the leader is reopened for write in the same
            ' transaction to change its line type before the commit.
            Dim curLdr As MLeader = mldId.GetObject(OpenMode.ForWrite)
            curLdr.LeaderLineType = LeaderType.SplineLeader
            oTrs.Commit()
        End Using

    End Sub

    ' pass 8/22/2018
    Public Sub LeaderText()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Draws a straight multileader with typed text from the start point to the end point, in
        ' the active space.
        SupExtEditor.SetCommandHelp(edt, "")

        ' prompt for first vertex
        Dim pntPt1 As New PromptPointOptions(vbCrLf + "DS> Leader Start Point:")
        Dim ptrPt1 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt1)
        If ptrPt1.Status <> PromptStatus.OK Then Exit Sub

        ' prompt for text base point
        Dim pntPt2 As New PromptPointOptions(vbCrLf + "DS> Leader End Point:")
        pntPt2.UseBasePoint = True
        pntPt2.BasePoint = ptrPt1.Value
        Dim ptrPt2 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt2)
        If ptrPt2.Status <> PromptStatus.OK Then Exit Sub

        Dim pntTxt As New PromptStringOptions(vbCrLf + "DS> Leader Text:")
        ' AllowSpaces keeps its default of False, so a space ends the text entry just as Enter
        ' does.
        Dim penTxt As PromptResult = SupExtEditor.ActEdt().GetString(pntTxt)
        If penTxt.Status <> PromptStatus.OK Then Exit Sub

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            SupExtBlockRec.AddMleader(SupExtEditor.ActSpc(), ptrPt1.Value, ptrPt2.Value, penTxt.StringResult)
            oTrs.Commit()
        End Using

    End Sub

    ' 4/1/2020 pass
    Public Sub LineJump()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Adds jumps where chosen curves cross other curves. The option loop keeps asking until
        ' Begin has run or the prompt is cancelled; Gap, Reverse and Style change a setting, save
        ' it, and show the menu again with the new values.
        SupExtEditor.SetCommandHelp(edt, "")

        Dim cmd As Boolean = True
        Dim rgp$ = "DrwLinJmp"

        ' Gap, reverse flag and style come from the DrwLinJmp registry key. The gap defaults to
        ' the editor's text size and the style to Round.
        Dim gap# = CDbl(GenRegistry.RegGetValue("ToolPac", rgp, "GapDis", SupExtEditor.TextSize(SupExtEditor.ActEdt())))
        Dim rev As Boolean = CBool(GenRegistry.RegGetValue("ToolPac", rgp, "ResRev", "False"))
        Dim typ$ = CStr(GenRegistry.RegGetValue("ToolPac", rgp, "StyTyp", "Round"))

        While cmd

            ' present options
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Gap:" & gap.ToString & ", Reverse:" & rev & ", Style:" & typ, True)
            Dim pntKeySeg As New PromptKeywordOptions(vbCrLf + "DS> Option:")
            pntKeySeg.Keywords.Add("Begin")
            pntKeySeg.Keywords.Add("Gap")
            pntKeySeg.Keywords.Add("Reverse")
            pntKeySeg.Keywords.Add("Style")
            pntKeySeg.Keywords.Default = "Begin"
            Dim pkrKeySeg As PromptResult = SupExtEditor.ActEdt().GetKeywords(pntKeySeg)

            Select Case pkrKeySeg.Status
                Case PromptStatus.OK, PromptStatus.Keyword
                    Select Case pkrKeySeg.StringResult
                        Case "Begin"
                            Dim ftrTvs As New List(Of TypedValue)()
                            ' Both selections are limited to multilines, old-style polylines,
                            ' lightweight polylines and splines. The first set receives the jumps,
                            ' and the second supplies the crossing curves.
                            ftrTvs.Add(New TypedValue(CInt(DxfCode.Start), "MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
                            Dim ftrObj As New SelectionFilter(ftrTvs.ToArray())
                            SupExtEditor.ActEdt().WriteMessage(vbLf + "DS> Select Geometry to Add Jumps ...")
                            Dim selRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(ftrObj)
                            ' Cancelling either selection goes back to the option menu rather than
                            ' ending the command.
                            If selRes.Status <> PromptStatus.OK Then Continue While
                            SupExtEditor.ActEdt().WriteMessage(vbLf + "DS> Select Geometry to Intersect ...")
                            Dim sclRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(ftrObj)
                            If sclRes.Status <> PromptStatus.OK Then Continue While

                            ' loop through selected objects and add to processings
                            Dim selLst As New List(Of ObjectId)
                            ' The bump is drawn at the segment azimuth minus 90 degrees normally
                            ' and plus 90 when reversed, which puts it on the other side of the
                            ' curve.
                            Dim dblAng As Double = CDbl(IIf(rev = CBool("False"), -90.0, 90.0))
                            Dim dfs As Double = CDbl(IIf(rev = CBool("False"), 1.0, -1.0))

                            ' loop through each selected object as sub entities
                            Dim tynLst As List(Of ObjectId) = New List(Of ObjectId)(selRes.Value.GetObjectIds)
                            Dim sclLst As List(Of ObjectId) = New List(Of ObjectId)(sclRes.Value.GetObjectIds)

                            Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
                                Dim oBtr As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)

                                ' oConvert elements to vertex3d
                                ' add physical vertex at gap
                                ' add point 0 width = stop draw
                                For Each oId As ObjectId In tynLst
                                    Dim curEnt As Entity = oId.GetObject(OpenMode.ForWrite)
                                    ' curFig holds the curve's vertex data. curSrt keys each
                                    ' vertex by its distance along the curve, so the jump vertices
                                    ' added later fall into the right place in the sequence.
                                    Dim curFig As List(Of Vertex3d) = GenFigures.GetData(curEnt)
                                    Dim curSrt As SortedDictionary(Of Double, Vertex3d) = New SortedDictionary(Of Double, Vertex3d)
                                    Dim tynCrv As Curve = DirectCast(curEnt, Curve)
                                    ' Distances are measured on tynFlt, a flattened copy of the
                                    ' curve, with each vertex point flattened to Z 0 first, so
                                    ' vertex heights do not change the distance keys.
                                    Dim tynFlt As Curve = SupExtCurve.Flattened(tynCrv)
                                    For Each curVtx As Vertex3d In curFig
                                        Dim dblFnd As Double = tynFlt.GetDistAtPoint(SupExtPoint3d.Flattened(curVtx.Point, 0.0))
                                        ' SortedDictionary.Add throws on a repeated key. Two
                                        ' vertices at the same distance, or a jump vertex that
                                        ' lands exactly on an existing key, stop the command, and
                                        ' the transaction is disposed without a commit.
                                        curSrt.Add(dblFnd, curVtx)
                                    Next

                                    ' find intersections points any
                                    For Each scnId As ObjectId In sclLst
                                        ' A curve in both selections is never tested against
                                        ' itself.
                                        If Not scnId.Equals(oId) Then
                                            Dim sclEnt As Entity = scnId.GetObject(OpenMode.ForWrite)

                                            ' look for closest point
                                            Dim sclCol As Point3dCollection = New Point3dCollection
                                            ' OnBothOperands returns only points where both curves
                                            ' actually cross, not points on their extensions.
                                            curEnt.IntersectWith(sclEnt, Intersect.OnBothOperands, sclCol,
                                                                 System.IntPtr.Zero, System.IntPtr.Zero)

                                            If sclCol.Count > 0 Then
                                                For Each curFnd As Point3d In sclCol

                                                    ' get closest point
                                                    curFnd = tynFlt.GetClosestPointTo(curFnd, False)
                                                    Dim sclPrm# = tynFlt.GetParameterAtPoint(curFnd)
                                                    If sclPrm > tynFlt.StartParam AndAlso sclPrm < tynFlt.EndParam Then

                                                        ' split segment at gap begin point
                                                        Dim sclDst# = tynFlt.GetDistanceAtParameter(sclPrm)
                                                        Dim prvDst# = sclDst - gap * 0.5
                                                        Dim brkPt1 = tynCrv.GetPointAtDist(prvDst)
                                                        Dim nxtDst# = sclDst + gap * 0.5
                                                        Dim brkPt2 = tynCrv.GetPointAtDist(nxtDst)

                                                        ' get intervening points
                                                        Dim segAng = ExtMath.Azimuth(brkPt1, brkPt2)
                                                        Dim incDst# = prvDst

                                                        ' process based on line type
                                                        Select Case typ
                                                            ' Angled uses one apex half a gap off the midpoint.
                                                            ' Its keys stay within the gap, so with gap 2 the
                                                            ' keys are 39, 40 and 41.
                                                            Case "Angled"
                                                                Dim prvVtx As Vertex3d = New Vertex3d(brkPt1, 0)
                                                                curSrt.Add(prvDst, prvVtx)
                                                                Dim ctlVtx As Point3d = SupExtPoint3d.HalfWayTo(brkPt1, brkPt2)
                                                                ctlVtx = ExtMath.PntPolar(ctlVtx, segAng + dblAng, gap * 0.5, Double.MinValue)
                                                                incDst += gap * 0.5
                                                                curSrt.Add(incDst, New Vertex3d(ctlVtx))
                                                                incDst += gap * 0.5
                                                                Dim nxtVtx As Vertex3d = New Vertex3d(brkPt2, 0)
                                                                curSrt.Add(incDst, nxtVtx)

                                                            ' Boxed uses two corners half a gap off the line,
                                                            ' one above each break point. With gap 2 starting at
                                                            ' 39 the keys are 39, 39.5, 40.5 and 41, one per
                                                            ' vertex in drawing order.
                                                            Case "Boxed"
                                                                Dim prvVtx As Vertex3d = New Vertex3d(brkPt1, 0)
                                                                curSrt.Add(prvDst, prvVtx)
                                                                incDst += gap * 0.25
                                                                Dim ctlVtx As Point3d = ExtMath.PntPolar(brkPt1, segAng + dblAng, gap * 0.5, Double.MinValue)
                                                                curSrt.Add(incDst, New Vertex3d(ctlVtx))
                                                                incDst += gap * 0.5
                                                                ctlVtx = ExtMath.PntPolar(brkPt2, segAng + dblAng, gap * 0.5, Double.MinValue)
                                                                curSrt.Add(incDst, New Vertex3d(ctlVtx))
                                                                incDst += gap * 0.25
                                                                Dim nxtVtx As Vertex3d = New Vertex3d(brkPt2, 0)
                                                                curSrt.Add(incDst, nxtVtx)

                                                            ' None adds the break point at 39, a marker vertex
                                                            ' of type -1 at the crossing, keyed by its distance
                                                            ' on the original curve, and the break point at 41.
                                                            ' The marker later splits the curve into separate
                                                            ' pieces.
                                                            Case "None"
                                                                Dim prvVtx As New Vertex3d(brkPt1)
                                                                curSrt.Add(prvDst, prvVtx)
                                                                Dim incVtx As New Vertex3d(curFnd, 0, -1)
                                                                Dim incDbl As Double = tynCrv.GetDistAtPoint(curFnd)
                                                                curSrt.Add(incDbl, incVtx)
                                                                Dim nxtVtx As Vertex3d = New Vertex3d(brkPt2, 0)
                                                                curSrt.Add(nxtDst, nxtVtx)

                                                            ' Round adds only the two break points, at 39 and 41
                                                            ' for a gap of 2. The second constructor argument is
                                                            ' 1 for the first break point, where the other
                                                            ' styles pass 0.
                                                            Case "Round"
                                                                Dim prvVtx As Vertex3d = New Vertex3d(brkPt1, 1)
                                                                curSrt.Add(prvDst, prvVtx)
                                                                Dim nxtVtx As Vertex3d = New Vertex3d(brkPt2, 0)
                                                                curSrt.Add(nxtDst, nxtVtx)
                                                        End Select

                                                    End If
                                                Next
                                            End If
                                        End If
                                    Next

                                    ' replace for new segments
                                    If typ.Equals("None") Then

                                        ' make a copy of the lines
                                        Dim Tri As List(Of Point3d) = New List(Of Point3d)
                                        curSrt.Add(Double.MaxValue, New Vertex3d(Nothing, 0, -1))
                                        For Each vtx As KeyValuePair(Of Double, Vertex3d) In curSrt
                                            If vtx.Value.Type = -1 Then
                                                ' create a new polyline from Tri
                                                SupExtBlockRec.AddLwPolyline(oBtr, Tri, Nothing).SetPropertiesFrom(curEnt)
                                                Tri.Clear()
                                            Else
                                                Tri.Add(vtx.Value.Point)
                                            End If
                                        Next
                                        selLst.Add(oId)
                                    Else
                                        ' build new polyline to erase
                                        curFig.Clear()
                                        For Each kvp As KeyValuePair(Of Double, Vertex3d) In curSrt
                                            curFig.Add(kvp.Value)
                                        Next

                                        ' assign to entity and update
                                        GenFigures.SetData(curEnt, curFig)
                                    End If
                                    ' The flattened copy was never added to the database, so it is
                                    ' disposed here once its curve is finished.
                                    tynFlt.Dispose()
                                Next
                                ' Only the originals split by None are erased, after every curve
                                ' has been processed.
                                SupExtDatabase.ObjectErase(SupExtDatabase.ActDbs(), selLst)
                                oTrs.Commit()
                            End Using

                            ' set cmd to end operation
                            cmd = False

                        Case "Gap"
                            Dim pntDis As New PromptDistanceOptions(vbCrLf + "DS> Gap Distance:")
                            pntDis.DefaultValue = gap
                            Dim prdDis As PromptDoubleResult = SupExtEditor.ActEdt().GetDistance(pntDis)
                            ' A new gap is used and saved only when the distance prompt returns
                            ' OK.
                            If prdDis.Status = PromptStatus.OK Then
                                gap = prdDis.Value
                                GenRegistry.RegPutValue("ToolPac", rgp, "GapDis", gap)
                            End If
                        Case "Reverse"
                            ' Reverse simply flips the flag and saves it; CBool("True") and
                            ' CBool("False") are the Boolean literals.
                            If rev = CBool("True") Then
                                rev = CBool("False")
                            ElseIf rev = CBool("False") Then
                                rev = CBool("True")
                            End If
                            GenRegistry.RegPutValue("ToolPac", rgp, "ResRev", rev)
                        Case "Style"
                            Dim pntKey As New PromptKeywordOptions(vbCrLf + "DS> Option:")
                            pntKey.Keywords.Add("Angled")
                            pntKey.Keywords.Add("Boxed")
                            pntKey.Keywords.Add("None")
                            pntKey.Keywords.Add("Round")
                            pntKey.Keywords.Default = typ
                            Dim pkrKey As PromptResult = SupExtEditor.ActEdt().GetKeywords(pntKey)
                            Select Case pkrKey.Status
                                ' A style is saved only when a keyword is returned, so cancelling
                                ' this sub-prompt keeps the current style.
                                Case PromptStatus.OK, PromptStatus.Keyword
                                    typ = pkrKey.StringResult()
                                    GenRegistry.RegPutValue("ToolPac", rgp, "StyTyp", typ)
                            End Select
                    End Select
                ' Any status other than OK or Keyword, such as Escape, leaves the loop without
                ' processing anything.
                Case Else
                    cmd = False
            End Select
        End While

    End Sub

    ' 4/24/2020 pass
    Public Sub MaskInterior()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Puts a solid hatch or a wipeout under each selected closed object, moves the object to
        ' the top of the draw order, and can group the object with its mask.
        SupExtEditor.SetCommandHelp(edt, "")

        Dim rgp$ = "DrwMskInt"
        Dim pntOpt As New PromptKeywordOptions(vbCrLf + "DS> Masking Method:")
        pntOpt.Keywords.Add("Hatch")
        pntOpt.Keywords.Add("Wipeout")
        ' The method default comes from the registry. Both choices are saved only after the bind
        ' prompt has also succeeded.
        pntOpt.Keywords.Default = GenRegistry.RegGetValue("ToolPac", rgp, "MthOpt", "Wipeout")
        Dim ptrOpt As PromptResult = SupExtEditor.ActEdt().GetKeywords(pntOpt)
        If ptrOpt.Status <> PromptStatus.OK Then Exit Sub

        ' select geometry in order
        Dim oTvs As New List(Of TypedValue)()
        oTvs.Add(New TypedValue(CInt(DxfCode.Operator), "*"))
        Dim oFlt As New SelectionFilter(oTvs.ToArray())
        Dim selRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(oFlt)
        If selRes.Status <> PromptStatus.OK Then Exit Sub

        ' SORTENTS is set to 127 before any draw order is changed below.
        Application.SetSystemVariable("SORTENTS", 127)
        Dim pntBnd As New PromptKeywordOptions(vbCrLf + "DS> Bind Mask/Geometry:")
        pntBnd.Keywords.Add("Yes")
        pntBnd.Keywords.Add("No")
        pntBnd.Keywords.Default = GenRegistry.RegGetValue("ToolPac", rgp, "BndOpt", "Yes")
        Dim ptrBnd As PromptResult = SupExtEditor.ActEdt().GetKeywords(pntBnd)
        If ptrBnd.Status <> PromptStatus.OK Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", rgp, "MthOpt", ptrOpt.StringResult)
        GenRegistry.RegPutValue("ToolPac", rgp, "BndOpt", ptrBnd.StringResult)

        Dim selIds As List(Of ObjectId) = New List(Of ObjectId)(selRes.Value.GetObjectIds)
        Using oTrs As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each curId As ObjectId In selIds
                Dim curEnt As Entity = curId.GetObject(OpenMode.ForRead)
                Dim btrId As ObjectId = curEnt.BlockId
                ' The mask is created in the source entity's own block table record, so it stays
                ' beside the source.
                Dim btr As BlockTableRecord = btrId.GetObject(OpenMode.ForWrite)

                ' These outline points are used only for the wipeout boundary; the hatch is built
                ' from the source id.
                Dim ptCol As List(Of Point3d) = SupExtEntity.Points(curEnt, New PointParms(-1))

                Dim elmHch As Entity = Nothing
                Select Case ptrOpt.StringResult
                    Case "Hatch"
                        ' btrId is reused to hold the new hatch's id, which is reopened as the
                        ' Hatch that may be grouped.
                        btrId = SupExtBlockRec.AddHatch(btr, curId, "SOLID", 1, True)
                        elmHch = DirectCast(btrId.GetObject(OpenMode.ForWrite), Hatch)
                    Case "Wipeout"
                        Dim wip As New Wipeout
                        wip.SetDatabaseDefaults()
                        ' The wipeout boundary uses the outline points reduced to 2D, with the +Z
                        ' normal.
                        wip.SetFrom(SupExtPoint2d.ToCollection(SupExtPoint3d.To2D(ptCol)), New Vector3d(0, 0, 1))
                        btr.AppendEntity(wip)
                        oTrs.AddNewlyCreatedDBObject(wip, True)
                        elmHch = wip
                End Select

                ' move elements to top
                SupExtBlockRec.MoveToTop(btr, SupExtObjectId.ToList(curId))

                ' check for group
                If ptrBnd.StringResult = "Yes" Then
                    ' An anonymous group holds the source and its mask, so that selecting one
                    ' selects both.
                    Dim grp As Group = SupExtGroup.GroupAddAnon("")
                    Dim lst As List(Of ObjectId) = New List(Of ObjectId)()
                    lst.Add(curId)
                    lst.Add(elmHch.ObjectId)
                    SupExtGroup.AddObjectIds(grp, lst)
                End If
            Next
            oTrs.Commit()
        End Using

    End Sub

    Public Sub PointsAtPerc()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Places points at typed percentages along one linear object, over and over, until Enter
        ' or Escape.
        SupExtEditor.SetCommandHelp(edt, "")

        ' select the base horizontal geometry
        Dim pntSel As New PromptEntityOptions(vbCrLf + "DS> Select Linear Object:")
        Dim entSel As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(pntSel)
        If entSel.Status <> PromptStatus.OK Then Exit Sub

        Dim donDun As Boolean = False
        While Not donDun

            ' get percent
            Dim pntPrc As New PromptDoubleOptions(vbCrLf + "DS> Percent Distance (0.0 to 100.0):")
            pntPrc.AllowNone = True
            ' AllowNone lets Enter return a non-OK status. That status, like Escape, ends the
            ' loop.
            Dim prdPer As PromptDoubleResult = SupExtEditor.ActEdt().GetDouble(pntPrc)
            If prdPer.Status = PromptStatus.OK Then
                ' Each point has its own transaction, so points already placed are kept whatever
                ' happens to later entries.
                Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
                    Dim curEnt As Entity = entSel.ObjectId.GetObject(OpenMode.ForRead)
                    If SupExtEntity.IsLinear(curEnt) Then
                        ' The percentage is divided by 100, so 25 becomes 0.25 for PointAtPerc.
                        ' The point is added and echoed only when IsValid accepts it; a non-linear
                        ' object just produces nothing on each entry.
                        Dim ptr As Point3d = SupExtCurve.PointAtPerc(DirectCast(curEnt, Curve), prdPer.Value / 100.0, True)
                        If SupExtPoint3d.IsValid(ptr) Then
                            SupExtBlockRec.AddPoint(SupExtEditor.ActSpc(), ptr)
                            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Point At: " + SupExtPoint3d.ToStringXYZ(ptr, ""), True)
                        End If
                    End If
                    oTrs.Commit()
                End Using
            Else
                donDun = True
            End If
        End While

    End Sub

    ' pass 1/20/2021
    Public Sub ShadowRectangle()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Draws a wide rectangle polyline between two picked corners, with square or filleted
        ' corners. Style, width and fillet radius are remembered in the registry.
        SupExtEditor.SetCommandHelp(edt, "")

        Dim rgp$ = "DrwShaRec"

        ' check for rounded
        Dim pntSty As New PromptKeywordOptions(vbCrLf + "DS> Draw Option: ")
        pntSty.Keywords.Add("Rounded")
        pntSty.Keywords.Add("Squared")
        pntSty.AllowNone = True
        pntSty.Keywords.Default = GenRegistry.RegGetValue("ToolPac", rgp, "PmtRes", "Squared")
        Dim ptrSty As PromptResult = SupExtEditor.ActEdt().GetKeywords(pntSty)

        ' Only OK or Keyword from the style prompt continues; anything else ends the command
        ' without saving.
        If ptrSty.Status = PromptStatus.OK OrElse ptrSty.Status = PromptStatus.Keyword Then

            ' get width of total polyline
            Dim pntWid As New PromptDoubleOptions(vbCrLf + "DS> Polyline Width: ")
            ' The width must be greater than zero. AllowNone lets Enter accept the default, and
            ' only an OK status continues.
            pntWid.AllowZero = False
            pntWid.AllowNegative = False
            pntWid.AllowNone = True
            pntWid.DefaultValue = CDbl(GenRegistry.RegGetValue("ToolPac", rgp, "WidRes", 0.1))
            Dim prdWid As PromptDoubleResult = SupExtEditor.ActEdt().GetDouble(pntWid)

            If prdWid.Status = PromptStatus.OK Then

                ' get fillet radius if needed
                Dim dblRng As Double = 0
                If ptrSty.StringResult = "Rounded" Then
                    Dim pntFil As New PromptDoubleOptions(vbCrLf + "DS> Fillet Radius: ")
                    pntFil.AllowZero = False
                    pntFil.AllowNegative = False
                    pntFil.AllowNone = True
                    pntFil.DefaultValue = CDbl(GenRegistry.RegGetValue("ToolPac", rgp, "FilRes", 0.25))
                    Dim prdFil As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(pntFil)
                    If prdFil.Status = PromptStatus.OK Then dblRng = prdFil.Value
                End If

                ' get start point
                Dim pntStr As New PromptPointOptions(vbCrLf + "DS> First Corner): ")
                Dim ptrStr As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntStr)
                If ptrStr.Status = PromptStatus.OK Then

                    ' get end point
                    Dim pntEnd As New PromptCornerOptions(vbCrLf + "DS> Other Corner): ", ptrStr.Value)
                    Dim ptrEnd As PromptPointResult = SupExtEditor.ActEdt().GetCorner(pntEnd)
                    If ptrEnd.Status = PromptStatus.OK Then

                        ' make extents
                        Dim ovr As Extents3d = New Extents3d()
                        ovr.AddPoint(ptrStr.Value)
                        ovr.AddPoint(ptrEnd.Value)

                        ' cycle through each type
                        If ptrSty.StringResult = "Rounded" Then
                            ' get points for shadow rectangle
                            Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
                                Dim pwr As Polyline = SupExtPolyline.PolyShadowRnd(SupExtExtents3d.Points2D(ovr, False), prdWid.Value, dblRng)
                                SupExtEditor.ActSpc().AppendEntity(pwr)
                                oTrs.AddNewlyCreatedDBObject(pwr, True)
                                oTrs.Commit()
                            End Using
                        ElseIf ptrSty.StringResult = "Squared" Then
                            ' get points for shadow rectangle
                            Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
                                Dim pwr As Polyline = SupExtPolyline.PolyShadowSqr(SupExtExtents3d.Points2D(ovr, False), prdWid.Value)
                                SupExtEditor.ActSpc().AppendEntity(pwr)
                                oTrs.AddNewlyCreatedDBObject(pwr, True)
                                oTrs.Commit()
                            End Using
                        End If
                    End If
                End If
                ' The settings are saved whenever the width was accepted, even if a corner pick
                ' was cancelled. FilRes is saved as 0 after a Squared run.
                GenRegistry.RegPutValue("ToolPac", rgp, "FilRes", dblRng)
                GenRegistry.RegPutValue("ToolPac", rgp, "PmtRes", ptrSty.StringResult)
                GenRegistry.RegPutValue("ToolPac", rgp, "WidRes", prdWid.Value)
            End If
        End If

    End Sub

    Public Sub ShrinkPoints()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Draws a closed boundary around selected nodal objects. It starts at the leftmost node
        ' and, at each node, turns to the candidate with the smallest angle from the previous
        ' node, until the walk returns to the start or finds no candidate.
        SupExtEditor.SetCommandHelp(edt, "")

        ' select nodal objects
        Dim typVal As Short() = New Short(0) {}
        Dim oprVal As String() = New String(0) {}
        typVal(0) = CShort(0)
        oprVal(0) = GenOther.ObjPointsNodal()
        ' The selection uses one filter pair, type code 0 with the operator string from
        ' ObjPointsNodal, and returns the objects as Long values. An empty result ends the
        ' command.
        Dim selOut As List(Of Long) = AcdApp.PmtGetSelection("DS> Select Nodal Objects to Process ...", typVal, oprVal)
        Dim ptrBeg As EntitySupport.PointX = Nothing
        If selOut.Count <= 0 Then Exit Sub
        Dim regPts(selOut.Count - 1) As EntitySupport.PointX
        SupExtEditor.ProgressInit(SupExtEditor.ActEdt(), "Evaluating Nodes: ", selOut.Count)
        Dim dblXBeg As Double = Double.MaxValue
        For cnt As Long = 0 To selOut.Count - 1
            ' Only the first point of each object is used. The node with the smallest X becomes
            ' the start, and on equal X the earlier node is kept.
            Dim curPts As List(Of EntitySupport.PointX) = GenOther.ObjPointsGetX(selOut(CInt(cnt)), -1.0)
            regPts(CInt(cnt)) = curPts(0)
            If curPts(0).X < dblXBeg Then
                dblXBeg = curPts(0).X
                ptrBeg = curPts(0)
            End If
            SupExtEditor.ProgressBump(SupExtEditor.ActEdt())
        Next
        SupExtEditor.ProgressStop(SupExtEditor.ActEdt())

        ' start pcr
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Processing ... Please Wait", True)
        Dim donDun As Boolean = False
        Dim selVtx As New List(Of EntitySupport.PointX)
        selVtx.Add(ptrBeg)
        ' ptrPrv starts as a helper point 1 unit from the start at angle 0, so that the first turn
        ' has a previous direction to be measured from.
        Dim ptrPrv As EntitySupport.PointX = GenMath.PntPolarX(selVtx(selVtx.Count - 1), 0, 1, Double.MinValue)
        Dim intSel As Long = 0
        Do
            intSel = -1
            Dim dblAng As Double = 360.0
            For cnt As Long = 0 To regPts.Length - 1
                ' Candidates equal, within 1e-8, to the current node or the previous node are
                ' skipped, which stops the walk from going straight back the way it came.
                If GenMath.PntEqualX(regPts(CInt(cnt)), selVtx(selVtx.Count - 1), False, 0.00000001) OrElse GenMath.PntEqualX(regPts(CInt(cnt)), ptrPrv, False, 0.00000001) Then Continue For
                Dim ang# = ExtMath.Angle3P(GenTypeDef.XYZ2P3D(selVtx(selVtx.Count - 1)), GenTypeDef.XYZ2P3D(ptrPrv), GenTypeDef.XYZ2P3D(regPts(CInt(cnt))), True)
                If ang < dblAng Then
                    dblAng = ang
                    intSel = cnt
                End If
            Next
            If intSel > -1 Then
                ' Picking the start node again, by a 3D comparison, closes the walk. If no
                ' candidate is found, the walk also stops and keeps the nodes collected so far.
                If Not GenMath.PntEqualX(regPts(CInt(intSel)), selVtx(0), True, 0.00000001) Then
                    ptrPrv = selVtx(selVtx.Count - 1)
                    selVtx.Add(regPts(CInt(intSel)))
                Else
                    donDun = True
                End If
            Else
                donDun = True
            End If
        Loop Until donDun

        ' draw boundary
        If selVtx.Count >= 2 Then
            Dim regPra As GenTypeDef.DsPolylineX = Nothing
            regPra.Layer = SupExtEditor.ActiveLayer()
            regPra.Color = CInt(SupExtEditor.ActiveColor())
            GenPolyline.PolylineResizeX(regPra, selVtx.Count, True)
            regPra.VtxPts = selVtx.ToArray()
            regPra.Closed = True
            GenOther.PolyAddX("Model", regPra)
        End If

    End Sub

    ' pass 2/17/2020
    Public Sub Traverse()

        ' set help
        Dim edt As Editor = SupExtEditor.ActEdt()
        ' Draws a traverse: from a start point, each typed or picked distance adds a leg along the
        ' current azimuth. Keywords turn or set the azimuth, close the figure or undo the last
        ' leg, and transient lines preview the legs until a polyline is made.
        SupExtEditor.SetCommandHelp(edt, "")

        ' prompt for seed point
        Dim pntPt1 As New PromptPointOptions(vbCrLf + "DS> Starting Point:")
        Dim ptrPt1 As PromptPointResult = SupExtEditor.ActEdt().GetPoint(pntPt1)
        If ptrPt1.Status <> PromptStatus.OK Then Exit Sub

        ' cmd options
        Dim dblAzm As Double = 0
        Dim intCnt As Integer = -1
        Dim donDun As Boolean = False
        Dim ptrSrt As Point3d = ptrPt1.Value
        ' The direction pointer shows the current azimuth at the current point, starting at 0,
        ' which is north.
        SupExtEditor.DrawPointer(SupExtEditor.ActEdt(), ptrSrt, dblAzm, 10)
        Dim lstPts As New List(Of Point3d)(New Point3d() {ptrSrt})

        Using oTrs As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()

            Do Until donDun

                Dim pntDst As New PromptDistanceOptions(vbCrLf + "DS> Enter Distance or :")
                pntDst.Keywords.Add("Angle")
                pntDst.Keywords.Add("Close")
                pntDst.Keywords.Add("Flip")
                pntDst.Keywords.Add("Left")
                pntDst.Keywords.Add("Right")
                pntDst.Keywords.Add("North")
                pntDst.Keywords.Add("South")
                pntDst.Keywords.Add("East")
                pntDst.Keywords.Add("West")
                ' Undo is offered only when there is at least one leg to remove.
                If lstPts.Count > 1 Then pntDst.Keywords.Add("Undo")
                pntDst.AllowNone = True
                Dim pdr As PromptDoubleResult = SupExtEditor.ActEdt().GetDistance(pntDst)

                ' The preview is cleared and redrawn from lstPts after every prompt, so it always
                ' matches the collected points.
                SupExtEditor.DrawClear(SupExtEditor.ActEdt)
                If lstPts.Count > 1 Then
                    For cnt As Integer = 0 To lstPts.Count - 2
                        SupExtEditor.DrawLine(SupExtEditor.ActEdt(), lstPts(cnt + 0), lstPts(cnt + 1), 1)
                    Next
                End If

                If pdr.Status = PromptStatus.Keyword Then

                    Select Case pdr.StringResult.ToUpper
                        Case "ANGLE"
                            Dim pntAng As New PromptAngleOptions(vbCrLf + "DS> Enter or Pick Two Points for New Angle Direction:")
                            pntAng.BasePoint = ptrSrt
                            pntAng.UseBasePoint = True
                            ' The picked angle is a math angle, and Math2Azimuth converts it to
                            ' the azimuth used for the legs.
                            dblAzm = GenMath.Math2Azimuth(SupExtEditor.ActEdt().GetAngle(pntAng).Value)
                        ' Close ends the loop with intCnt 1, which later makes the polyline
                        ' closed.
                        Case "CLOSE" : donDun = True : intCnt = 1
                        Case "EAST" : dblAzm = 90
                        Case "FLIP" : dblAzm += 180
                        ' Left and Right turn relative to the current direction, while North,
                        ' South, East and West set it outright.
                        Case "LEFT" : dblAzm -= 90
                        Case "NORTH" : dblAzm = 0
                        Case "RIGHT" : dblAzm += 90
                        Case "SOUTH" : dblAzm = 180
                        Case "UNDO"
                            If lstPts.Count <= 0 Then Exit Select
                            lstPts.RemoveAt(lstPts.Count - 1)
                            ptrSrt = lstPts(lstPts.Count - 1)
                            SupExtEditor.DrawClear(SupExtEditor.ActEdt)
                            If lstPts.Count <= 1 Then Exit Select
                            For cnt As Integer = 0 To lstPts.Count - 2
                                SupExtEditor.DrawLine(SupExtEditor.ActEdt(), lstPts(cnt + 0), lstPts(cnt + 1), 1)
                            Next
                        Case "WEST" : dblAzm = 270
                    End Select

                    ' The azimuth is wrapped by a single step. Starting at 0, Left gives -90,
                    ' which becomes 270; 270 plus Flip gives 450, which becomes 90. A value of
                    ' exactly 360 is left as it is.
                    If Not donDun Then
                        If dblAzm < 0 Then
                            dblAzm = 360 - Math.Abs(dblAzm)
                        ElseIf dblAzm > 360 Then
                            dblAzm -= 360
                        End If
                    End If

                ElseIf pdr.Status = PromptStatus.OK Then
                    Dim curDst As Double = pdr.Value
                    ' The new point lies at the typed distance along the current azimuth and
                    ' becomes the start of the next leg.
                    Dim curPtr As Point3d = ExtMath.PntPolar(ptrSrt, dblAzm, curDst, Double.MinValue)
                    SupExtEditor.DrawLine(SupExtEditor.ActEdt(), ptrSrt, curPtr, 1)
                    lstPts.Add(curPtr)
                    ptrSrt = curPtr
                ElseIf pdr.Status = PromptStatus.Cancel Then
                    donDun = True : intCnt = -1
                Else
                    donDun = True : intCnt = 0
                End If

                ' keep the directional pointer up but don't update lines
                SupExtEditor.DrawPointer(SupExtEditor.ActEdt(), ptrSrt, dblAzm, 10)

            Loop

            ' creat polyline from points collected in lstPts
            If intCnt > -1 AndAlso lstPts.Count > 1 Then
                Dim selId As ObjectId = ObjectId.Null
                Using oTrn As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
                    Dim oBtr As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
                    Using oPol As Polyline = New Polyline(lstPts.Count)
                        oPol.SetDatabaseDefaults()
                        For cnt As Integer = 0 To lstPts.Count - 1
                            oPol.AddVertexAt(cnt, SupExtPoint3d.To2D(lstPts(cnt)), 0.0, 0.0, 0.0)
                        Next
                        ' Plinegen keeps the linetype pattern running through the vertices,
                        ' instead of restarting it on every leg.
                        oPol.Plinegen = True
                        ' The polyline is closed only when the traverse ended with Close.
                        oPol.Closed = IIf(intCnt = 1, True, False)
                        oBtr.AppendEntity(oPol)
                        oTrn.AddNewlyCreatedDBObject(oPol, True)
                        selId = oPol.ObjectId
                    End Using
                    oTrn.Commit()
                End Using
            End If
            oTrs.Commit()
        End Using
        ' The preview lines and the pointer are transient graphics, so they are cleared here once
        ' the command ends.
        SupExtEditor.DrawClear(SupExtEditor.ActEdt())

    End Sub

End Module
