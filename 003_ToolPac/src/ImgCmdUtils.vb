' Implements AutoCAD commands for raster IMAGE entities. They cover aligning, scaling and rotating
' references, rebuilding a window of pixels as a block, clipping, clipboard transfer, merging
' tiles, pixel editing, labels and lists, PDF export, purge and reload, and reading and writing
' world files. Most commands prompt through SupExtEditor.ActEdt(), open a transaction on the
' active database, change references, definitions or image files, then commit. Single-image
' commands get their target from GetOrSelectImage and stop when its id is not valid. The private
' helpers each serve specific commands: CompImgInd sorts tiles for Consolidate, AngleFromX,
' PolarPoint and ReadWorldFile place world-file images, and PromptKeywordInput feeds keywords to
' DrawObjects.
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Microsoft.Win32

Public Module ImgCmdUtils
    ''' <summary>
    ''' One record per tile for Consolidate. ArrInd is the order in which the tile was accepted.
    ''' RefOid is the reference. RefWid and RefHgt are its model-space width and height. InsPnt is
    ''' index 0 of SupExtRasterRef.Corners, which ScaleRotate treats as the lower-left corner.
    ''' FilNam is the definition's active file. Because this is a Structure, a value read out of a
    ''' list is a copy, and changes to it only persist once it is assigned back into the list.
    ''' </summary>
    Private Structure ImgIndType
        Public ArrInd As Integer
        Public RefOid As ObjectId
        Public RefWid As Double
        Public RefHgt As Double
        Public InsPnt As Point3d
        Public FilNam As String
    End Structure

    ''' <summary>
    ''' Moves the selected images by two point pairs. The old base point is moved onto the new base
    ''' point. The image is then scaled about the new base by the ratio of the new to the old
    ''' base-to-reference distance, and rotated about the new base by the angle between the two
    ''' reference lines. With the float option, each moved image's footprint collects crossing
    ''' entities, which go to the top of model space's draw order in one call after every image is
    ''' done.
    ''' </summary>
    Public Sub AlignFloat()

        ' When SupExtEditor.HasImages reports no images, the command only echoes a message and
        ' asks for nothing.
        If SupExtEditor.HasImages(SupExtEditor.ActEdt()) Then

            ' Set Dynamic Help
            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

            ' Get old base point
            Dim PnpOpt As New PromptPointOptions(vbCrLf & "DS> Image Base Point:")
            Dim PnpRes As PromptPointResult = SupExtEditor.ActEdt().GetPoint(PnpOpt)
            ' Each prompt leaves the command on any status other than OK, so nothing in the
            ' drawing changes until all four points, the float option and the selection have been
            ' supplied.
            If PnpRes.Status <> PromptStatus.OK Then Exit Sub
            Dim OldeBas As Point3d = PnpRes.Value

            ' Get old ref point
            PnpOpt = New PromptPointOptions(vbCrLf & "DS> Image Reference Point:")
            PnpRes = SupExtEditor.ActEdt().GetPoint(PnpOpt)
            If PnpRes.Status <> PromptStatus.OK Then Exit Sub
            Dim OldeRef As Point3d = PnpRes.Value

            ' Get new base point
            PnpOpt = New PromptPointOptions(vbCrLf & "DS> New Base Point:")
            PnpRes = SupExtEditor.ActEdt().GetPoint(PnpOpt)
            If PnpRes.Status <> PromptStatus.OK Then Exit Sub
            Dim NewBas As Point3d = PnpRes.Value

            ' Get new ref point
            PnpOpt = New PromptPointOptions(vbCrLf & "DS> New Reference Point:")
            PnpRes = SupExtEditor.ActEdt().GetPoint(PnpOpt)
            If PnpRes.Status <> PromptStatus.OK Then Exit Sub
            Dim NewRef As Point3d = PnpRes.Value

            ' Get float option
            Dim PkwOpt As New PromptKeywordOptions(vbCrLf & "DS> Float Geometry:")
            ' The choice is later compared with the exact string "Yes", both inside the image loop
            ' and before the draw-order change.
            PkwOpt.Keywords.Add("Yes")
            PkwOpt.Keywords.Add("No")
            PkwOpt.Keywords.Default = "Yes"
            Dim PkwRes As PromptResult = SupExtEditor.ActEdt().GetKeywords(PkwOpt)
            If PkwRes.Status <> PromptStatus.OK Then Exit Sub

            ' Get images to adjust
            Dim TypVal As New List(Of TypedValue)
            ' The DxfCode.Start filter of "IMAGE" restricts the selection to raster images, which
            ' is what lets each selected id be used as a RasterImage in the loop below.
            TypVal.Add(New TypedValue(DxfCode.Start, "IMAGE"))
            SupExtEditor.ActEdt().WriteMessage(vbLf + "DS> Select Images to Process ...")
            Dim Filtr As New SelectionFilter(TypVal.ToArray)
            Dim SSpRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(Filtr)
            If SSpRes.Status <> PromptStatus.OK Then Exit Sub

            ' Local variables
            Dim BaseDis As Double, AllAng As Double = 0
            Dim RefDis As Double
            ' Translation that carries the old base onto the new base. For example, an old base at
            ' (0,0) and a new base at (10,5) give a displacement of (10,5,0).
            Dim VecDef As Vector3d = OldeBas.GetVectorTo(NewBas)

            ' Get distances for scale factors
            BaseDis = SupExtPoint3d.DistanceTo(OldeBas, OldeRef, False)
            ' The two distances give the scale factor RefDis / BaseDis. For example, an old
            ' base-to-reference distance of 20 and a new one of 30 scale every image by 1.5 about
            ' the new base point.
            RefDis = SupExtPoint3d.DistanceTo(NewBas, NewRef, False)

            ' Get angle for rotation factor
            Dim IntPnt As New Point3d
            ' When ExtMath.PntIntDirDir reports that the old and new base-to-reference lines meet,
            ' the rotation is the angle at that intersection between the old and new reference
            ' points. Otherwise it is the difference of the two azimuths, each shifted by 360
            ' before GenMath.AzimuthNormal. AllAng is in degrees, because it is later passed
            ' through GenDouble.ToRadians.
            If ExtMath.PntIntDirDir(OldeBas, OldeRef, NewBas, NewRef, IntPnt) > 0 Then
                ' Lines intersect
                AllAng = ExtMath.Angle3P(IntPnt, OldeRef, NewRef, False)
            Else
                Dim OldAng As Double = ExtMath.Azimuth(OldeBas, OldeRef) + 360
                Dim NewAng As Double = ExtMath.Azimuth(NewBas, NewRef) + 360
                AllAng = GenMath.AzimuthNormal(OldAng) - GenMath.AzimuthNormal(NewAng)
            End If

            ' Avoid errors with Begin/EndEdit
            Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction

                ' List to hold geometry to float
                Dim TilOids As New List(Of ObjectId)

                ' Get draw order table
                Dim BlkTblRcd As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
                ' The model-space draw order table is opened for write here so that a single
                ' MoveToTop can be applied after every image has been processed.
                Dim DwgOrdTab As DrawOrderTable = ActTra.GetObject(BlkTblRcd.DrawOrderTableId, OpenMode.ForWrite)

                ' Each selected image is transformed on its own. Geometry found for the float
                ' option accumulates in TilOids across all images.
                For Each TilOid As ObjectId In SSpRes.Value.GetObjectIds

                    Dim RasImg As RasterImage = TilOid.GetObject(OpenMode.ForWrite)
                    ' The displacement must come first. Scaling and rotation both pivot on NewBas,
                    ' and that is only where the old base point sits after the move. Applying them
                    ' before the move would pivot the image around a point it has not yet reached.
                    RasImg.TransformBy(Matrix3d.Displacement(VecDef))
                    RasImg.TransformBy(Matrix3d.Scaling(RefDis / BaseDis, NewBas))
                    ' Rotation is about the world Z axis through the new base point, so the image
                    ' turns in the XY plane only.
                    RasImg.TransformBy(Matrix3d.Rotation(GenDouble.ToRadians(AllAng), New Vector3d(0, 0, 1), NewBas))

                    ' Float geometry
                    If PkwRes.StringResult = "Yes" Then

                        ' Get corners
                        Dim RasCor As List(Of Point3d) = SupExtRasterRef.Corners(RasImg)

                        ' Get crossing geometry
                        Dim GeoVal As New List(Of TypedValue)
                        GeoVal.Add(New TypedValue(DxfCode.Start, "*"))
                        Dim MyFltr As New SelectionFilter(GeoVal.ToArray)
                        ' The corners of the already transformed image form the crossing polygon,
                        ' so geometry is gathered at the image's new location. The wildcard "*"
                        ' filter accepts every entity type.
                        Dim SelRes As PromptSelectionResult = ( _
                            SupExtEditor.ActEdt().SelectCrossingPolygon(SupExtPoint3d.ToCollection(RasCor), MyFltr))
                        If SelRes.Status = PromptStatus.OK Then

                            ' Add geo objects to list 
                            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                                ' The image lies inside its own footprint and would otherwise be
                                ' selected with the geometry and moved above itself.
                                If Not EntOid.Equals(TilOid) Then
                                    SupExtObjectId.CheckAdd(TilOids, EntOid)
                                End If
                            Next EntOid
                        End If
                    End If ' Float Geometry

                Next TilOid

                ' Move objects to top
                If PkwRes.StringResult = "Yes" Then
                    ' The draw order changes only when floating was chosen and at least one entity
                    ' was found, and then as one call for the whole collected list.
                    If TilOids.Count > 0 Then
                        DwgOrdTab.MoveToTop(SupExtObjectId.ToCollection(TilOids))
                    End If
                End If

                ' Save changes 
                ActTra.Commit()

            End Using
        Else
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Current Drawing Contains No Images !!!", True)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds a rectangular window of an image as vector geometry. The region is saved to a
    ''' temporary PNG, and each run of non-white pixels becomes a scaled reference to a shared
    ''' one-by-one solid block. All of these go into a new block definition named by
    ''' GenDateTime.DateTimeKey. One reference to that definition is then inserted at the window's
    ''' upper-left corner on the image's layer and colour, scaled so that one block unit equals one
    ''' model-space pixel size. That is why it overlays the image exactly.
    ''' </summary>
    Public Sub Block()

        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' Get selected RasterImage
        Dim ImgOid As ObjectId = GetOrSelectImage()
        If Not ImgOid.IsValid Then Exit Sub

        ' Collect region
        Dim PntOpt As New PromptPointOptions(vbCrLf & "DS> First Corner): ")
        Dim PntRes As PromptPointResult = SupExtEditor.ActEdt().GetPoint(PntOpt)
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim CrnOpt As New PromptCornerOptions(vbCrLf & "DS> Other Corner): ", PntRes.Value)
        Dim CrnRes As PromptPointResult = SupExtEditor.ActEdt().GetCorner(CrnOpt)
        If CrnRes.Status <> PromptStatus.OK Then Exit Sub

        ' Local variables
        Dim PixMod As Double = 0

        ' Window extents
        Dim WndExt As New Extents3d
        ' Adding both picked corners to an Extents3d gives the true minimum and maximum whatever
        ' order or direction the corners were picked in.
        WndExt.AddPoint(PntRes.Value)
        WndExt.AddPoint(CrnRes.Value)

        ' New block name for window extents
        Dim BlkNam As String = GenDateTime.DateTimeKey(Nothing)
        ' Anonymous block names are given out by AutoCAD as *U followed by a number, so the shared
        ' pixel block is found again on later runs by this text stored in its Comments rather than
        ' by name.
        Dim BndNam As String = "ImageBind Pixel"

        ' Transaction
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction

            ' Get needed tables and database objects
            Dim BlkTblRcd As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
            Dim BlkTbl As BlockTable = SupExtDatabase.ActDbs().BlockTableId.GetObject(OpenMode.ForWrite)
            Dim ImgRef As RasterImage = ImgOid.GetObject(OpenMode.ForRead)
            Dim ImgDef As RasterImageDef = ImgRef.ImageDefId.GetObject(OpenMode.ForRead)
            Dim MinPix As Point = SupExtRasterRef.PixelCoord(ImgRef, New Point3d(WndExt.MinPoint.X, WndExt.MaxPoint.Y, 0))
            Dim MaxPix As Point = SupExtRasterRef.PixelCoord(ImgRef, New Point3d(WndExt.MaxPoint.X, WndExt.MinPoint.Y, 0))

            ' Save window extents to temp file
            Dim TmpFil As String = Path.GetTempPath() & "\tempfile.png"
            ' The region always goes to the same temporary file name. It is deleted once the
            ' bitmap and its lock have been disposed, before the transaction commits.
            SupExtRasterRef.SaveRegion(ImgRef, WndExt, TmpFil, True)

            Using RasBmp As Bitmap = GenImage.LoadByStream(TmpFil)
                Dim RasWid As Integer = RasBmp.Width
                Dim RasHgt As Integer = RasBmp.Height

                ' LockedBitmap wraps the loaded bitmap for the many GetPixel and SetPixel calls
                ' below. Both it and the bitmap are disposed before the temporary file is removed.
                Using RasLck As New LockedBitmap(RasBmp)

                    ' Look for existing pixel block definition
                    Dim PixOid As ObjectId = ObjectId.Null
                    ' Only anonymous block records are checked. The first one whose Comments equal
                    ' the tag is reused, so repeated runs share one pixel block instead of
                    ' creating a new one each time.
                    For Each BlkOid As ObjectId In BlkTbl
                        Dim BlkRcd As BlockTableRecord = BlkOid.GetObject(OpenMode.ForRead)
                        If BlkRcd.IsAnonymous Then
                            If BlkRcd.Comments = BndNam Then
                                PixOid = BlkRcd.ObjectId
                                Exit For
                            End If
                        End If
                    Next BlkOid
                    ' When no tagged block exists, one is created. It holds a single solid and
                    ' becomes the unit that every coloured run references.
                    If PixOid = ObjectId.Null Then ' Add new
                        Using NewBlkRcd As New BlockTableRecord
                            With NewBlkRcd
                                .Name = "*U"
                                .Comments = BndNam
                                BlkTbl.Add(NewBlkRcd)
                            End With
                            ActTra.AddNewlyCreatedDBObject(NewBlkRcd, True)
                            PixOid = NewBlkRcd.ObjectId
                            ' A SOLID fills its third and fourth points in crossed order, so these
                            ' four points make a filled unit square from the insertion point one
                            ' unit right and one unit down. Downward matches the bitmap, whose
                            ' rows are placed at negative Y below.
                            Dim SldPix As New Solid(New Point3d(0, 0, 0), New Point3d(1, 0, 0), New Point3d(0, -1, 0), New Point3d(1, -1, 0))
                            ' Colour index 0 is ByBlock, so each reference's own Color, set from
                            ' the pixel, decides what colour the square shows.
                            SldPix.ColorIndex = 0
                            NewBlkRcd.AppendEntity(SldPix)
                            ActTra.AddNewlyCreatedDBObject(SldPix, True)
                        End Using
                    End If

                    ' Initialize progress timer
                    Dim ProTim As DateTime = DateAndTime.Now, ProCnt As Byte = 20
                    ' ProCnt is passed as the tolerance argument of GenColor.IsSimilar in the
                    ' white test. ColTol selects the output mode: 0 enables run merging, values
                    ' below 2 emit pixel-block references, and higher values emit one solid per
                    ' pixel.
                    Dim ColTol As Integer = 0

                    ' Create new block definition
                    SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Building Block Definition ... ", False)
                    GenSystem.DoEvents()
                    ' The new definition is named with the date-time key and added to the block
                    ' table before any entity is appended to it. The final reference looks it up
                    ' by that name.
                    Using NewBlkRcd As New BlockTableRecord

                        ' Append of block to database
                        NewBlkRcd.Name = BlkNam
                        BlkTbl.Add(NewBlkRcd)
                        ActTra.AddNewlyCreatedDBObject(NewBlkRcd, True)

                        ' Get rid of transparent pixels
                        For RowCnt As Integer = 0 To RasHgt - 1
                            For ColCnt As Integer = 0 To RasWid - 1
                                ' First pass: fully transparent pixels (alpha 0) are painted
                                ' white, so the background test in the second pass skips them like
                                ' any white area.
                                If RasLck.GetPixel(ColCnt, RowCnt).A = 0 Then
                                    RasLck.SetPixel(ColCnt, RowCnt, Color.White)
                                End If
                            Next ColCnt
                        Next RowCnt

                        ' Look for ranges of colors
                        For RowCnt As Integer = 0 To RasHgt - 1
                            For ColCnt As Integer = 0 To RasWid - 1

                                ' Get pixel Color
                                Dim PixClr As Color = RasLck.GetPixel(ColCnt, RowCnt)

                                ' Look for other colored pixels on row
                                If Not GenColor.IsSimilar(PixClr, Color.White, ProCnt) Then

                                    ' Pixels close to white count as background and produce
                                    ' nothing. Pixels already absorbed into an earlier run were
                                    ' painted white and are skipped the same way. XCnt and YCnt
                                    ' start at 1 for the current pixel.
                                    Dim YCnt As Integer = 1
                                    Dim XCnt As Integer = 1
                                    ' Run merging. For example, red at columns 2 to 4 on rows 0
                                    ' and 1, and at columns 2 and 3 on row 2, gives XCnt 3 from
                                    ' the right scan. Row 1 matches all three columns, so YCnt
                                    ' becomes 2. Row 2 matches only two, so the down scan stops
                                    ' there. One reference at (2,0) scaled 3 by 2 covers both
                                    ' rows, and row 2's pixels are handled later as their own run.
                                    If ColTol = 0 Then

                                        ' Look right --->
                                        If ColCnt < RasWid - 1 Then
                                            ' The run grows rightward only over exactly equal
                                            ' colours and stops at the first difference or at the
                                            ' bitmap edge. Each absorbed pixel is painted white so
                                            ' the column loop will not emit it a second time.
                                            If RasLck.GetPixel(ColCnt + 1, RowCnt) = PixClr Then
                                                For NexCol As Integer = ColCnt + 1 To RasWid - 1
                                                    If Not RasLck.GetPixel(NexCol, RowCnt) = PixClr Then
                                                        Exit For
                                                    End If
                                                    RasLck.SetPixel(NexCol, RowCnt, Color.White)
                                                    XCnt += 1
                                                Next NexCol
                                            End If
                                        End If

                                        ' Look down ...
                                        If XCnt > 1 Then
                                            ' Rows below are tried only for runs longer than one
                                            ' pixel, so a single pixel never extends downward. A
                                            ' row joins only when every pixel under the full run
                                            ' width matches exactly. The first row that fails ends
                                            ' the scan, and each joined row is painted white and
                                            ' adds one to YCnt.
                                            If RowCnt < RasHgt - 1 Then
                                                For NexRow As Integer = RowCnt + 1 To RasHgt - 1
                                                    Dim ColPix As Integer = 0
                                                    For XCol As Integer = ColCnt To ColCnt + XCnt - 1
                                                        If Not RasLck.GetPixel(XCol, NexRow) = PixClr Then
                                                            Exit For
                                                        End If
                                                        ColPix += 1
                                                    Next XCol
                                                    ' Check for match
                                                    If ColPix <> XCnt Then
                                                        Exit For
                                                    End If
                                                    ' Adjust pixels here 
                                                    For XCol As Integer = ColCnt To ColCnt + XCnt - 1
                                                        RasLck.SetPixel(XCol, NexRow, Color.White)
                                                    Next
                                                    YCnt += 1
                                                Next NexRow
                                            End If
                                        End If

                                    End If ' ColTol = 0

                                    ' Add entities to definition
                                    If ColTol < 2 Then
                                        ' Bitmap row numbers grow downward while model Y grows
                                        ' upward, so the row is negated. The reference sits at
                                        ' (column, -row) and is scaled XCnt by YCnt to cover the
                                        ' whole merged rectangle.
                                        Dim InsPnt As New Point3d(ColCnt, -RowCnt, 0)
                                        Using BlkRef As New BlockReference(InsPnt, PixOid)
                                            BlkRef.Color = SupExtColor.System2Color(PixClr)
                                            BlkRef.ScaleFactors = New Scale3d(XCnt, YCnt, 1)
                                            NewBlkRcd.AppendEntity(BlkRef)
                                            ActTra.AddNewlyCreatedDBObject(BlkRef, True)
                                        End Using
                                    Else
                                        ' Here each pixel gets its own unit solid, laid out at the
                                        ' same (column, -row) position as the references above.
                                        Dim Sld1Pix As New Solid _
                                        (New Point3d(ColCnt + 0, -RowCnt + 0, 0), _
                                        New Point3d(ColCnt + 1, -RowCnt + 0, 0), _
                                        New Point3d(ColCnt + 0, -RowCnt - 1, 0), _
                                        New Point3d(ColCnt + 1, -RowCnt - 1, 0))
                                        Sld1Pix.Color = SupExtColor.System2Color(PixClr)
                                        NewBlkRcd.AppendEntity(Sld1Pix)
                                        ActTra.AddNewlyCreatedDBObject(Sld1Pix, True)
                                    End If ' ColTol
                                End If ' IsSimilar
                            Next ColCnt
                        Next RowCnt

                    End Using ' Define block definition
                    SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Building Block Definition ... " & _
                        DateAndTime.Now.Subtract(ProTim).TotalSeconds.ToString("0.00 Seconds"), True)
                    GenSystem.DoEvents()

                    ' Add new block reference that represents window extents
                    Dim RefWid As Double = SupExtExtents3d.Width(WndExt) / RasBmp.Width
                    ' Model units per bitmap pixel in each direction. For example, a window 50
                    ' units wide saved as a 100-pixel-wide bitmap gives 0.5.
                    Dim RefHgt As Double = SupExtExtents3d.Height(WndExt) / RasBmp.Height
                    ' PixMod is the mean of the two per-pixel sizes and is used only in the
                    ' closing message.
                    PixMod = GenDouble.DivideBy(GenDouble.Add(RefWid, RefHgt), 2)
                    ' The insertion point is the window's upper-left corner because the pixel grid
                    ' was built rightward and downward from (0,0). Scaling by the per-pixel sizes
                    ' makes the block cover the window exactly.
                    Using BlkRef As New BlockReference(SupExtExtents3d.UpperLeft(WndExt, False), BlkTbl(BlkNam))
                        BlkRef.SetDatabaseDefaults()
                        BlkRef.ScaleFactors = New Scale3d(RefWid, RefHgt, 1)
                        BlkRef.Layer = ImgRef.Layer
                        BlkRef.Color = ImgRef.Color
                        BlkTblRcd.AppendEntity(BlkRef)
                        ActTra.AddNewlyCreatedDBObject(BlkRef, True)
                    End Using

                End Using
            End Using

            ' Delete temporary file
            File.Delete(TmpFil)

            ' All done, save changes
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Committing Transaction ... ", False)
            GenSystem.DoEvents()
            ' The temporary file has already been deleted at this point. The messages echoed
            ' before and after the commit bracket what can be a long commit for large regions.
            ActTra.Commit()
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Committing Transaction ... Done.", True)
            GenSystem.DoEvents()

            ' Advise
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> One insert of " & BlkNam & " inserted at windowed location, this insert", True)
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> (scale " & PixMod.ToString("N4") & ") may not appear visible since it overlays exactly.", True)

        End Using ' db transaction
    End Sub

    ''' <summary>
    ''' Clips a picked image to the outline of a second picked entity. The outline's model-space
    ''' points are carried into the image's pixel space through the inverse of PixelToModelTransform
    ''' and flattened to 2D, because SetClipBoundary takes points in pixel coordinates.
    ''' </summary>
    Public Sub BoundClip()

        ' Store focused selection here
        Dim FocTil As RasterImage

        If SupExtEditor.HasImages(SupExtEditor.ActEdt()) Then

            ' Set Dynamic Help
            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

            ' Get image first
            Dim PntOpts As New PromptEntityOptions(vbLf + "DS> Select Image:")
            PntOpts.SetRejectMessage(vbLf + "DS> Selection Error !")
            PntOpts.AddAllowedClass(GetType(RasterImage), True)
            Dim PntSelRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(PntOpts)
            If PntSelRes.Status <> PromptStatus.OK Then Exit Sub

            ' Subsequent prompt for boundary
            PntOpts = New PromptEntityOptions(vbLf + "DS> Select Boundary:")
            PntOpts.SetRejectMessage(vbLf + "DS> Selection Error !")
            Dim ClpSelRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(PntOpts)
            ' The boundary prompt has no class filter, so any entity may be picked. Which of its
            ' points form the outline is decided by SupExtEntity.Points.
            If ClpSelRes.Status <> PromptStatus.OK Then Exit Sub

            ' Avoid Errors with begin/end
            Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction

                ' Get image 
                FocTil = (CType(ActTra.GetObject(PntSelRes.ObjectId, OpenMode.ForWrite), RasterImage))

                ' Get clipping data into 2D coords, model space
                Dim PntBnd As List(Of Point3d) = SupExtEntity.Points( _
                    ActTra.GetObject(ClpSelRes.ObjectId, OpenMode.ForRead), New PointParms(-1))

                ' Transform the boundary's 3D points into image's
                Dim PixTran As Matrix3d = FocTil.PixelToModelTransform
                ' Inverting the pixel-to-model matrix gives the model-to-pixel mapping that each
                ' boundary point needs.
                Dim CurdPix As Matrix3d = PixTran.Inverse()
                Dim ClpBnd As New Point2dCollection
                For Each BndPnt As Point3d In PntBnd
                    ' Convert2d on a default Plane drops the Z value and keeps X and Y in pixel
                    ' units.
                    ClpBnd.Add(BndPnt.TransformBy(CurdPix).Convert2d(New Plane()))
                Next

                ' Set new clipping boundary
                FocTil.SetClipBoundary(ClipBoundaryType.Poly, ClpBnd)

                ' Save changes
                ActTra.Commit()

            End Using ' Transaction
        Else
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Current Drawing Contains No Images !!!", True)
        End If
    End Sub

    ''' <summary>
    ''' Draws a closed polyline along a clipped image's clip boundary. GetClipBoundary returns pixel
    ''' coordinates, which are lifted to 3D and carried into model space with PixelToModelTransform
    ''' before becoming vertices with zero bulge and width. An unclipped image gets a message box
    ''' and no geometry, and the transaction is committed in either case.
    ''' </summary>
    Public Sub BoundGen()

        Dim FocTil As RasterImage

        If SupExtEditor.HasImages(SupExtEditor.ActEdt()) Then

            ' Set Dynamic Help
            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

            ' Get image
            Dim PntOpts As New PromptEntityOptions(vbLf + "DS> Select Image:")
            PntOpts.SetRejectMessage(vbLf + "DS> Selection Error !")
            PntOpts.AddAllowedClass(GetType(RasterImage), True)
            Dim PntSelRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(PntOpts)
            If PntSelRes.Status <> PromptStatus.OK Then Exit Sub

            ' Avoid Errors with begin/end
            Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction

                ' Model space is opened for write up front, because the new polyline is appended
                ' there.
                Dim BlkTblRcd As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)

                ' Get images
                FocTil = CType(PntSelRes.ObjectId.GetObject(OpenMode.ForWrite), RasterImage)

                ' Check to make sure images are clipped 
                If FocTil.IsClipped Then

                    ' Get clipping data into 2D coords, model space
                    Dim PntBnd As List(Of Point3d) = SupExtPoint2d.To3D(SupExtPoint3d.ToList(FocTil.GetClipBoundary()))

                    ' Transform the boundary's 3D points into image
                    Dim RasPix As Matrix3d = FocTil.PixelToModelTransform

                    ' Add boundary polyline to model
                    Dim BndPly As New Polyline(PntBnd.Count)
                    BndPly.SetDatabaseDefaults(SupExtDatabase.ActDbs())
                    For PntCnt As Integer = 0 To PntBnd.Count - 1
                        ' Each clip vertex is mapped from pixel space to model space before being
                        ' reduced to 2D for the polyline.
                        Dim BndPnt As Point3d = PntBnd(PntCnt).TransformBy(RasPix)
                        BndPly.AddVertexAt(PntCnt, SupExtPoint3d.To2D(BndPnt), 0, 0, 0)
                    Next
                    ' Closing the polyline joins the last clip vertex back to the first, so the
                    ' outline matches the closed clip region.
                    BndPly.Closed = True
                    BlkTblRcd.AppendEntity(BndPly)
                    ActTra.AddNewlyCreatedDBObject(BndPly, True)

                Else ' Is clipped 
                    MsgBox("Selected image reference is not clipped.",
                    MsgBoxStyle.Information, Nothing)
                End If

                ActTra.Commit()

            End Using ' Transaction
        Else
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Current Drawing Contains No Images !!!", True)
        End If

    End Sub

    ''' <summary>
    ''' Erases the pixels of one image that lie inside the outlines of the selected objects. Each
    ''' object's point list is handed to ImgEditorObj.EraseArea as a polygon. Save runs once after
    ''' all areas are processed, and only when the editor object reports IsValid.
    ''' </summary>
    Public Sub ClearAreas()

        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' Get selected RasterImage
        Dim ImgOid As ObjectId = GetOrSelectImage()
        If Not ImgOid.IsValid Then Exit Sub

        ' Get needed selection of objects
        SupExtEditor.ActEdt().WriteMessage(vbLf + "DS> Select Objects ...")
        Dim TypVal As New List(Of TypedValue)
        TypVal.Add(New TypedValue(DxfCode.Start, "*"))
        Dim Filtr As New SelectionFilter(TypVal.ToArray)
        ' The wildcard filter accepts any entity type. Which points each object gives is left to
        ' SupExtEntity.Points.
        Dim SSpRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(Filtr)
        If SSpRes.Status <> PromptStatus.OK Then Exit Sub

        ' Avoid errors with begin/end
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction

            ' Create and activate editor object
            Using EdtObj As New ImgEditorObj(ImgOid)

                ' Get the object going
                If EdtObj.IsValid Then

                    ' Erase objects
                    For Each ObjOid As ObjectId In SSpRes.Value.GetObjectIds
                        Dim BndPnt As List(Of Point3d) = SupExtEntity.Points( _
                            ObjOid.GetObject(OpenMode.ForRead), New PointParms(-1))
                        ' An outline needs at least three points to enclose an area, so objects
                        ' yielding two points or fewer are skipped.
                        If BndPnt.Count > 2 Then
                            EdtObj.EraseArea(BndPnt)
                        End If
                    Next ObjOid

                    ' Save changes
                    EdtObj.Save()

                End If ' Editor object

            End Using ' Editor Object
            ' The database transaction is committed after the editor object has been disposed,
            ' whether or not the editor object was valid.
            ActTra.Commit()

        End Using ' db transaction 

    End Sub

    ''' <summary>
    ''' Copies the bitmap behind a chosen image's definition to the Windows clipboard. The bitmap
    ''' comes from ExtRasterDef.GetBitmap. The clipboard is cleared first, and ContainsImage is read
    ''' back afterwards to decide between the success and error messages.
    ''' </summary>
    Public Sub ClipCopy()

        Dim ClpBmp As Bitmap

        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' Get selected RasterImage
        Dim ImgOid As ObjectId = GetOrSelectImage()
        If Not ImgOid.IsValid Then Exit Sub

        ' Put it on the clipboard
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            ' The reference is opened only to reach its definition. The clipboard gets the
            ' definition's bitmap, not a clipped or transformed view of it.
            ClpBmp = ExtRasterDef.GetBitmap(CType(ImgOid.GetObject(OpenMode.ForRead), RasterImage).ImageDefId.GetObject(OpenMode.ForRead))
            Clipboard.Clear()
            Clipboard.SetImage(ClpBmp)
            If Clipboard.ContainsImage Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Selected Image Copied to Clipboard", True)
            Else
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Error Copying Image to Clipboard !!!", True)
            End If
            ActTra.Commit()
        End Using

    End Sub

    Public Sub ClipPaste()

        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' Be sure the clipboard contains an image
        If Clipboard.ContainsImage Then

            ' Save file name
            Using ImgSav As New SaveFileDialog

                ' Pick new image file name
                ImgSav.Filter = "All Supported Formats|*.bmp;*.gif;*.jpg;*.png;*.tif|" & _
                    "Windows Bitmap (*.bmp)|*.bmp|" & _
                    "CompuServe Gif (*.gif)|*.gif|" & _
                    "Joint Photographic Experts Group (*.jpg)|*.jpg|" & _
                    "Portable Network Graphics (*.png)|*.png|" & _
                    "Tagged Image File (*.tif)|*.tif"
                ImgSav.Title = "Save Image File"
                ' Nothing happens if the save dialog is cancelled. The clipboard image must be
                ' written to a file first, because the new definition is loaded from that file.
                If ImgSav.ShowDialog = DialogResult.OK Then

                    ' Get insertion point
                    Dim BasOpt As New PromptPointOptions(vbCrLf & "DS> Insertion Point (Lower Left):")
                    Dim BasRes As PromptPointResult = SupExtEditor.ActEdt().GetPoint(BasOpt)
                    If BasRes.Status <> PromptStatus.OK Then Exit Sub

                    ' Save locals
                    Dim NewFil As String = ImgSav.FileName
                    ' The DIMSCALE system variable is read as a number and passed to
                    ' SupExtBlockRec.AddImage. The closing message tells the user to adjust the
                    ' size afterwards.
                    Dim DimScl As Double = CDbl(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("DIMSCALE"))

                    ' Save clipboard to file
                    Using ClpBmp As Bitmap = CType(Clipboard.GetImage, Bitmap)
                        ' The output format follows the chosen file's extension through
                        ' GenImage.FormatByExt. For example, a name ending in .png is written in
                        ' the format that helper returns for that extension.
                        ClpBmp.Save(ImgSav.FileName, GenImage.FormatByExt(Path.GetExtension(NewFil)))

                        ' Begin DB transaction to add file to drawing and then into model
                        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction

                            ' Get needed objects
                            Dim BlkTblRcd As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
                            ' The file now exists on disk, so SupExtDatabase.ImageLoad can create
                            ' a definition from it inside the same transaction that inserts the
                            ' reference.
                            Dim SavRasDef As RasterImageDef = SupExtDatabase.ImageLoad(SupExtDatabase.ActDbs(), NewFil, "")

                            ' Add image to drawing
                            SupExtBlockRec.AddImage(BlkTblRcd, SavRasDef, BasRes.Value, DimScl)

                            ' Save changes
                            ActTra.Commit()

                        End Using ' db transaction
                        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Image placed at default value, adjust as needed.", True)

                    End Using ' Free resource
                End If ' Save file name
            End Using ' Free resource
        Else
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Clipboard Does Not Appear to Contain an Image !!!", True)
        End If ' Contains image

    End Sub

    ''' <summary>
    ''' Replaces the pixels of an existing image definition with the clipboard image through
    ''' ExtRasterDef.SetBitmap. The clipboard is checked before the image prompt, so an empty
    ''' clipboard asks for nothing.
    ''' </summary>
    Public Sub ClipUpdate()

        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' Be sure the clipboard contains an image
        If Clipboard.ContainsImage = True Then

            ' Get selected RasterImage
            Dim ImgOid As ObjectId = GetOrSelectImage()
            If Not ImgOid.IsValid Then Exit Sub

            ' Begin db transaction
            Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
                ' The reference is opened only to reach its definition. Every reference to that
                ' definition will show the new pixels.
                ExtRasterDef.SetBitmap(CType(ImgOid.GetObject(OpenMode.ForRead), RasterImage).ImageDefId.GetObject(OpenMode.ForRead), _
                    CType(Clipboard.GetImage, Bitmap))
                ActTra.Commit()
            End Using ' Db transaction

            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Existing Raster Definition Updated.", True)

        Else
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Clipboard Does Not Appear to Contain an Image !!!", True)
        End If ' Contains image

    End Sub

    ''' <summary>
    ''' Merges unrotated image tiles that share edges into fewer, larger files. Tiles are sorted top
    ''' row first and left to right. A horizontal pass then joins runs of tiles with equal height on
    ''' the same baseline into the first tile's file, and a vertical pass does the same for stacked
    ''' tiles of equal width. Surviving references are re-oriented to their merged size. Merged-away
    ''' references are erased, and so are their definition and file once nothing else uses the
    ''' definition.
    ''' </summary>
    Public Sub Consolidate()

        Dim LtsPrg As Integer
        Dim LatPrg As Integer
        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' Get images to adjust
        SupExtEditor.ActEdt().WriteMessage(vbLf & "DS> Select Image Tiles ...")
        Dim TypVal As New List(Of TypedValue)
        TypVal.Add(New TypedValue(DxfCode.Start, "IMAGE"))
        Dim Filtr As New SelectionFilter(TypVal.ToArray)
        Dim SSpRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(Filtr)
        If SSpRes.Status <> PromptStatus.OK Then Exit Sub

        ' Get the fuzz value
        Dim NumOpt As New PromptDoubleOptions(vbCrLf & "DS> Fuzz Value:")
        ' The fuzz tolerance defaults to the last value stored in the registry, or 0.0001 if none
        ' is stored. A zero or negative entry ends the command, and an accepted value is stored
        ' back for next time.
        NumOpt.DefaultValue = CDbl(GenRegistry.RegGetValue("ToolPac", "AppGenSet", "FuzVal", 0.0001))
        Dim NumRes As PromptDoubleResult = SupExtEditor.ActEdt().GetDouble(NumOpt)
        If NumRes.Status <> PromptStatus.OK Then Exit Sub
        If NumRes.Value <= 0 Then Exit Sub

        ' Save this value for subsequent use
        GenRegistry.RegPutValue("ToolPac", "AppGenSet", "FuzVal", NumRes.Value)

        ' Local variables
        Dim ImgCnt As Integer = 0
        Dim ImgDat As New ImgIndType
        Dim ImgLst As New List(Of String)
        Dim ImgTil As New List(Of ImgIndType)
        Dim RefImg As New List(Of RasterImage)

        ' Advisory
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Consolidating Images ...", False)

        ' Avoid Errors with begin/end
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction

            ' Add images to list
            Dim NgvTil As Boolean = False
            For Each TilOid As ObjectId In SSpRes.Value.GetObjectIds

                Dim ImgRef As RasterImage = TilOid.GetObject(OpenMode.ForRead)
                Dim ImgDef As RasterImageDef = ImgRef.ImageDefId.GetObject(OpenMode.ForRead)
                ' Only unrotated tiles are accepted, because bitmaps are joined along plain X and
                ' Y and the final orientation is rebuilt from axis-aligned vectors.
                If ImgRef.Rotation = 0 Then

                    ' Check extension
                    Dim TilExt As String = Path.GetExtension(ImgDef.ActiveFileName).ToUpper.Replace(".", "")
                    ' The extension is upper-cased without its dot before the lookup. For example,
                    ' an active file ending in .tif is checked as TIF.
                    If GenImage.ImageExtensions().Contains(TilExt) Then

                        ' Set current sort element 
                        With ImgDat
                            ' ImgDat is one variable reused for every tile. Because it is a
                            ' Structure, ImgTil.Add stores a copy, so the next tile's values do
                            ' not overwrite earlier entries.
                            .ArrInd = ImgCnt
                            .FilNam = ImgDef.ActiveFileName
                            .InsPnt = SupExtRasterRef.Corners(ImgRef)(0)
                            .RefHgt = ImgRef.Height
                            .RefWid = ImgRef.Width
                            .RefOid = ImgRef.ObjectId
                        End With
                        ' Definitions are unloaded before their files may be overwritten by a
                        ' merge. The final loop loads the surviving ones again.
                        ImgDef.UpgradeOpen()
                        ImgDef.Unload(False)

                        ' Add this image to list 
                        ImgTil.Add(ImgDat)
                        ' RefImg keeps the opened RasterImage objects in the same order as ImgTil
                        ' before sorting, so the final loop can update or erase each one.
                        RefImg.Add(ImgRef)
                        ImgCnt += 1
                    Else
                        NgvTil = True
                    End If
                Else
                    NgvTil = True
                End If
            Next TilOid

            ' Make sure files can be scanned
            If NgvTil Then
                ' A single rotated tile or unsupported file type stops the whole merge with this
                ' message. No files are rewritten in that case.
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Rotation or File Type Error Occurred !!!", True)
            Else

                ' Make sure we have more than one image
                If ImgTil.Count > 1 Then

                    ' At least two tiles are needed, because the merge loop reads ImgTil(1) at
                    ' once. ImgTil is then sorted with CompImgInd so that neighbours in a row, and
                    ' later in a column, sit next to each other.
                    ImgCnt = 0

                    ' Sort images
                    ImgTil.Sort(AddressOf CompImgInd)

                    ' Process raster definitions
                    Dim RasArr() As RasterImage = RefImg.ToArray

                    ' JOIN HORIZONTAL
                    Dim MerOid As New List(Of ObjectId)
                    ' LstPnt marks the tile that receives merges, and NxtPnt marks the candidate
                    ' tested against it. MerOid collects the references whose pixels have been
                    ' absorbed into another tile.
                    Dim IsDon As Boolean = False : Dim LstPnt As Integer = 0 : Dim NxtPnt As Integer = 1

                    ' Initialize progress timer
                    SupExtEditor.ProgressInit(SupExtEditor.ActEdt(), "Horizontal: ", 100L)
                    ' The loop ends when NxtPnt reaches the end of the list, after every tile has
                    ' been either absorbed or used as an anchor.
                    Do Until IsDon

                        Dim RcdMrg As Boolean = False
                        Dim LstTil As ImgIndType = ImgTil(LstPnt)
                        Dim NxtTil As ImgIndType = ImgTil(NxtPnt)

                        ' A horizontal join needs equal model heights and equal lower-corner Y,
                        ' both within the fuzz value, and then equal pixel heights in the two
                        ' bitmaps.
                        If GenDouble.FuzzEqual(LstTil.RefHgt, NxtTil.RefHgt, NumRes.Value) Then
                            If GenDouble.FuzzEqual(LstTil.InsPnt.Y, NxtTil.InsPnt.Y, NumRes.Value) Then

                                Using ImgBmp1 As Bitmap = GenImage.LoadByStream(LstTil.FilNam), ImgBmp2 As Bitmap = GenImage.LoadByStream(NxtTil.FilNam)

                                    ' Dimensions match?
                                    If ImgBmp1.Height.Equals(ImgBmp2.Height) Then

                                        ' Merge files here                      
                                        Using MrgBmp As New Bitmap(ImgBmp1.Width + ImgBmp2.Width, ImgBmp1.Height)
                                            ' The merged bitmap is as wide as both tiles together
                                            ' and as tall as the first. For example, tiles 400 and
                                            ' 300 pixels wide give 700, with the second drawn
                                            ' starting at x 400. The result is written over the
                                            ' anchor tile's file.
                                            Using Graph As Graphics = Graphics.FromImage(MrgBmp)
                                                Graph.DrawImage(ImgBmp1, New Point(0, 0))
                                                Graph.DrawImage(ImgBmp2, New Point(ImgBmp1.Width, 0))
                                            End Using
                                            ' Save the results
                                            GenImage.SaveByStream(MrgBmp, LstTil.FilNam)
                                        End Using

                                        ' Adjust list information, save Oid
                                        LstTil.RefWid += NxtTil.RefWid
                                        ' LstTil is a copy of the list entry, so the accumulated
                                        ' width only takes effect once it is stored back. InsPnt
                                        ' stays as it is, because the merged image grows to the
                                        ' right of the same lower-left corner.
                                        ImgTil.Item(LstPnt) = LstTil
                                        ' On a merge NxtPnt moves on while LstPnt stays, so a
                                        ' third tile can join the already widened anchor. For
                                        ' example, tiles A, B and C in one row: A absorbs B,
                                        ' NxtPnt becomes 2, A absorbs C, NxtPnt becomes 3, which
                                        ' equals the count, and the pass ends. Without a merge,
                                        ' the candidate becomes the new anchor.
                                        MerOid.Add(NxtTil.RefOid)
                                        RcdMrg = True
                                    End If
                                End Using ' Free resources
                            End If
                        End If

                        ' Adjust controls
                        If RcdMrg Then
                            ' Next pointer up one in the list
                            NxtPnt += 1
                        Else
                            ' Move pointers along
                            LstPnt = NxtPnt : NxtPnt = LstPnt + 1
                        End If

                        ' Have we reached the end of the list
                        If NxtPnt = ImgTil.Count Then IsDon = True

                        ' Update progress 
                        LatPrg = CInt(Math.Max(LstPnt, NxtPnt) / ImgTil.Count * 100)
                        ' Progress is the further of the two pointers as a percentage of the list
                        ' size, bumped only when it grows. For example, 8 tiles with NxtPnt at 4
                        ' give 50.
                        If LatPrg > LtsPrg Then
                            SupExtEditor.ProgressBump(SupExtEditor.ActEdt())
                            LtsPrg = LatPrg
                        End If

                    Loop ' IsDon

                    ' Stop progress timer
                    SupExtEditor.ProgressStop(SupExtEditor.ActEdt())
                    GenSystem.DoEvents()

                    ' Purge merged images
                    For Each ObjOid As Object In MerOid
                        ' Merged tiles leave ImgTil before the vertical pass. Exit For is
                        ' required, because removing from a list while a For Each is still walking
                        ' it would throw on the next step.
                        For Each TilItm As ImgIndType In ImgTil
                            If TilItm.RefOid.Equals(ObjOid) Then
                                ImgTil.Remove(TilItm)
                                Exit For
                            End If
                        Next TilItm
                    Next ObjOid

                    ' JOIN VERTICAL 
                    If ImgTil.Count > 1 Then

                        ' Reset progress variables and sort list
                        LatPrg = 0 : LtsPrg = 0
                        ' The vertical pass reuses the pointer scheme on the re-sorted, shorter
                        ' list, with its progress counters reset.
                        ImgTil.Sort(AddressOf CompImgInd)
                        IsDon = False : LstPnt = 0 : NxtPnt = 1

                        ' Initialize progress timer
                        SupExtEditor.ProgressInit(SupExtEditor.ActEdt(), "Vertical: ", 100L)
                        Do Until IsDon

                            Dim RcdMrg As Boolean = False
                            Dim LstTil As ImgIndType = ImgTil(LstPnt)
                            Dim NxtTil As ImgIndType = ImgTil(NxtPnt)

                            ' A vertical join needs equal model widths and equal lower-corner X,
                            ' both within the fuzz value, and then equal pixel widths in the two
                            ' bitmaps.
                            If GenDouble.FuzzEqual(LstTil.RefWid, NxtTil.RefWid, NumRes.Value) Then
                                If GenDouble.FuzzEqual(LstTil.InsPnt.X, NxtTil.InsPnt.X, NumRes.Value) Then

                                    ' Yes!, load bitmaps from file 
                                    Using ImgBmp1 As Bitmap = GenImage.LoadByStream(LstTil.FilNam), ImgBmp2 As Bitmap = GenImage.LoadByStream(NxtTil.FilNam)

                                        ' Dimensions match?
                                        If ImgBmp1.Width = ImgBmp2.Width Then

                                            ' Merge files vertically 
                                            Using ImgAdd As New Bitmap(ImgBmp1.Width, ImgBmp1.Height + ImgBmp2.Height)
                                                ' The upper tile is drawn at the top and the lower
                                                ' one below it. For example, heights of 200 and 150
                                                ' pixels give 350, with the second starting at y
                                                ' 200. The result overwrites the anchor's file.
                                                Using NewGph As Graphics = Graphics.FromImage(ImgAdd)
                                                    NewGph.DrawImage(ImgBmp1, New Point(0, 0))
                                                    NewGph.DrawImage(ImgBmp2, New Point(0, ImgBmp1.Height))
                                                End Using

                                                ' Save the results
                                                GenImage.SaveByStream(ImgAdd, LstTil.FilNam)
                                            End Using

                                            ' Adjust list information
                                            LstTil.RefHgt += NxtTil.RefHgt
                                            ' The sort puts the higher tile first, so the merged
                                            ' image extends below the anchor and its lower corner
                                            ' drops by the lower tile's height. For example, a
                                            ' corner at y 100 with a 50-unit tile below moves to y
                                            ' 50.
                                            LstTil.InsPnt = New Point3d(LstTil.InsPnt.X, LstTil.InsPnt.Y - NxtTil.RefHgt, 0)
                                            ' The changed copy is written back, and the absorbed
                                            ' tile is recorded so that its reference is erased at
                                            ' the end.
                                            ImgTil.Item(LstPnt) = LstTil
                                            MerOid.Add(NxtTil.RefOid)
                                            RcdMrg = True
                                        End If
                                    End Using ' Free resources
                                End If
                            End If

                            ' Adjust controls
                            If RcdMrg Then
                                ' Next pointer up one in the list
                                NxtPnt += 1
                            Else
                                ' Move pointers along
                                LstPnt = NxtPnt : NxtPnt = LstPnt + 1
                            End If

                            ' Have we reached the end of the list
                            If NxtPnt = ImgTil.Count Then IsDon = True

                            ' Update progress
                            LatPrg = CInt(Math.Max(LstPnt, NxtPnt) / ImgTil.Count * 100)
                            If LatPrg > LtsPrg Then
                                SupExtEditor.ProgressBump(SupExtEditor.ActEdt())
                                LtsPrg = LatPrg
                            End If

                        Loop ' IsDon

                        ' Stop progress timer
                        SupExtEditor.ProgressStop(SupExtEditor.ActEdt())
                        GenSystem.DoEvents()

                    End If ' Join vertical

                    ' Process remaining images
                    For Each DefObj As RasterImage In RefImg

                        ' The references were opened for read during collection, so each one is
                        ' upgraded before it is changed or erased.
                        DefObj.UpgradeOpen()
                        Dim RasDef As RasterImageDef = DefObj.ImageDefId.GetObject(OpenMode.ForWrite)
                        ' References not recorded as merged are survivors and get a new size. The
                        ' others are removed.
                        If Not MerOid.Contains(DefObj.ObjectId) Then

                            ' Update raster reference
                            For Each TilItm As ImgIndType In ImgTil
                                If TilItm.RefOid.Equals(DefObj.ObjectId) Then
                                    ' The new orientation is axis-aligned, with width along X and
                                    ' height along Y from the accumulated sizes at the tile's
                                    ' lower corner. This is valid because only unrotated tiles
                                    ' were admitted.
                                    Dim WalVec As New Vector3d(TilItm.RefWid, 0, 0)
                                    Dim WalHgt As New Vector3d(0, TilItm.RefHgt, 0)
                                    ' The definition is loaded again here, which reads the merged
                                    ' file now on disk.
                                    RasDef.Load()
                                    DefObj.Orientation = _
                                        New CoordinateSystem3d(TilItm.InsPnt, WalVec, WalHgt)
                                    Exit For
                                End If ' Need to reset orientation             
                            Next TilItm
                        Else ' Erase unneeded files 
                            ' The absorbed reference is erased first. Its definition and file are
                            ' removed only when GetEntityCount then returns 0, so a definition
                            ' still used elsewhere is kept.
                            DefObj.Erase()
                            Dim FndErs As Boolean = False
                            If RasDef.GetEntityCount(FndErs) = 0 Then
                                File.Delete(RasDef.ActiveFileName)
                                RasDef.Erase()
                            End If
                        End If
                    Next

                End If
            End If

            ' All done, save changes
            ActTra.Commit()

        End Using ' transaction
    End Sub

    ''' <summary>
    ''' Draws the selected objects into one image through ImgEditorObj.DrawObjects and can erase the
    ''' source objects afterwards. Typing COlor or DElete at the selection prompt raises an
    ''' exception from PromptKeywordInput. It is caught here to change that setting, and the loop
    ''' then prompts again. The loop ends after a selection attempt that raises nothing, and both
    ''' settings are then stored in the registry.
    ''' </summary>
    Public Sub DrawObjects()

        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' Get selected RasterImage
        Dim ImgOid As ObjectId = GetOrSelectImage()
        If Not ImgOid.IsValid Then Exit Sub

        ' Local variables
        Dim DelObj As Boolean = CBool(GenRegistry.RegGetValue("ToolPac", "AppGenSet", "DelObj", True))
        ' Both settings start from the registry: erasing defaults to True and the colour to
        ' "Object".
        Dim DrwCol As String = CStr(GenRegistry.RegGetValue("ToolPac", "AppGenSet", "DrwCol", "Object"))

        ' Loop until done
        Dim CanCel As Boolean = False
        Do Until CanCel

            ' Get color set
            Dim BotSet As String = "DS> "
            ' The current settings are echoed on every pass, so a change made through a keyword
            ' shows before the next prompt.
            BotSet = BotSet & "Color:" & DrwCol & ",  "
            BotSet = BotSet & "Delete:" & DelObj.ToString
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), BotSet, True)
            Try

                ' Get selection of objects
                Dim SOpt As New PromptSelectionOptions
                ' The capital letters set the accepted shortcuts, CO and DE.
                SOpt.Keywords.Add("COlor")
                SOpt.Keywords.Add("DElete")
                SOpt.MessageForAdding = vbLf + "DS> Select Objects or " & SOpt.Keywords.GetDisplayString(True)
                SOpt.MessageForRemoval = vbLf + "DS> Remove Objects or " & SOpt.Keywords.GetDisplayString(True)
                ' The handler belongs to this pass's options object and is removed again after the
                ' inner Try.
                AddHandler SOpt.KeywordInput, AddressOf PromptKeywordInput
                Try
                    Dim SpsRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(SOpt)
                    If SpsRes.Status = PromptStatus.OK Then
                        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
                            Using EdtObj As New ImgEditorObj(ImgOid)
                                ' Only the first letter of the colour word is passed, B, O or W,
                                ' which is the form ImgEditorObj.DrawObjects receives.
                                If EdtObj.IsValid Then

                                    ' Draw objects
                                    EdtObj.DrawObjects(New List(Of ObjectId)(SpsRes.Value.GetObjectIds), DrwCol.Substring(0, 1))

                                    ' Save changes
                                    EdtObj.Save()

                                End If ' Editor object
                            End Using ' Editor Object

                            ' Delete objects
                            If DelObj Then
                                ' Source objects are erased in the same transaction as the drawing
                                ' step, so a single commit records both.
                                For Each ObjOid As ObjectId In SpsRes.Value.GetObjectIds
                                    Dim ObjEnt As Entity = ObjOid.GetObject(OpenMode.ForWrite)
                                    ObjEnt.Erase()
                                Next ObjOid
                            End If

                            ' Save changes
                            ActTra.Commit()

                        End Using ' db transaction 
                    End If ' SpsRes.Status = PromptStatus.OK
                    ' This is reached only when GetSelection returned without a keyword exception,
                    ' including when the user cancelled, and it ends the loop.
                    CanCel = True

                Catch ex As System.Exception

                    ' Catch keyword message
                    If TypeOf (ex) Is Autodesk.AutoCAD.Runtime.Exception AndAlso _
                        (CType(ex, Autodesk.AutoCAD.Runtime.Exception)).ErrorStatus = ErrorStatus.OK Then
                        ' An AutoCAD exception carrying ErrorStatus.OK marks a keyword thrown on
                        ' purpose. Its message holds the typed input and is matched by its ending,
                        ' ignoring case. Any other exception is swallowed and the loop prompts
                        ' again.
                        Dim ErrMsg As String = ex.Message
                        If ErrMsg.EndsWith("COLOR", StringComparison.OrdinalIgnoreCase) Then
                            Dim PkwOpt As New PromptKeywordOptions(vbCrLf & "DS> Draw Color:")
                            PkwOpt.Keywords.Add("Black")
                            PkwOpt.Keywords.Add("Object")
                            PkwOpt.Keywords.Add("White")
                            ' The current colour is offered as the default, and pressing Enter is
                            ' accepted as well as choosing a keyword.
                            PkwOpt.Keywords.Default = DrwCol
                            PkwOpt.AllowNone = True
                            Dim PkwRes As PromptResult = SupExtEditor.ActEdt().GetKeywords(PkwOpt)
                            If PkwRes.Status = PromptStatus.OK Or PkwRes.Status = PromptStatus.None Then
                                DrwCol = PkwRes.StringResult
                            End If
                        ElseIf ErrMsg.EndsWith("DELETE", StringComparison.OrdinalIgnoreCase) Then
                            ' DElete needs no further prompt and simply flips the setting.
                            DelObj = Not DelObj
                        End If
                    End If

                End Try
                ' Detaching the handler keeps the options object from calling back after this
                ' pass.
                RemoveHandler SOpt.KeywordInput, AddressOf PromptKeywordInput

            Catch ex As System.Exception
                ' Errors outside the selection step are shown in a message box, and the loop
                ' prompts again.
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
            End Try
        Loop

        ' Save settings
        GenRegistry.RegPutValue("ToolPac", "AppGenSet", "DelObj", DelObj)
        GenRegistry.RegPutValue("ToolPac", "AppGenSet", "DrwCol", DrwCol)

    End Sub

    ''' <summary>
    ''' Copies a windowed region of an image into a new file beside the source. The file is named
    ''' from the source's base name, a space, GenDateTime.DateTimeKey and the source extension. It
    ''' is then loaded as a new definition and inserted at the window's lower-left corner with the
    ''' window's width and height, so it sits over the region it came from.
    ''' </summary>
    Public Sub Extract()

        ' Begin Selection
        Dim ImgOid As ObjectId = GetOrSelectImage()
        If Not ImgOid.IsValid Then Exit Sub

        ' Collect region
        Dim PntOpt As New PromptPointOptions(vbCrLf & "DS> First Corner): ")
        Dim PntRes As PromptPointResult = SupExtEditor.ActEdt().GetPoint(PntOpt)
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim CrnOpt As New PromptCornerOptions(vbCrLf & "DS> Other Corner): ", PntRes.Value)
        Dim CrnRes As PromptPointResult = SupExtEditor.ActEdt().GetCorner(CrnOpt)
        If CrnRes.Status <> PromptStatus.OK Then Exit Sub

        ' Window extents
        Dim WndExt As New Extents3d
        ' Adding both corners to the extents makes the window independent of the order in which
        ' the corners were picked.
        WndExt.AddPoint(PntRes.Value)
        WndExt.AddPoint(CrnRes.Value)

        ' Avoid errors to use begin/end
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction

            ' Get needed tables and database objects
            Dim BlkTblRcd As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
            Dim ImgRef As RasterImage = ImgOid.GetObject(OpenMode.ForRead)
            Dim ImgDef As RasterImageDef = ImgRef.ImageDefId.GetObject(OpenMode.ForRead)
            SupExtRasterRef.PixelCoord(ImgRef, New Point3d(WndExt.MinPoint.X, WndExt.MaxPoint.Y, 0))
            SupExtRasterRef.PixelCoord(ImgRef, New Point3d(WndExt.MaxPoint.X, WndExt.MinPoint.Y, 0))

            ' Save window extents to new file
            Dim SysFil As String = ImgDef.ActiveFileName
            ' For example, a source file map.png becomes map <key>.png in the same folder, where
            ' the key comes from GenDateTime.DateTimeKey.
            Dim NewFil As String = Path.GetDirectoryName(SysFil) & "\" & Path.GetFileNameWithoutExtension(SysFil)
            NewFil = NewFil & " " & GenDateTime.DateTimeKey(Nothing) & Path.GetExtension(SysFil)
            SupExtRasterRef.SaveRegion(ImgRef, WndExt, NewFil, True)

            ' Add new image def to drawing
            Dim NewDef As RasterImageDef = SupExtDatabase.ImageLoad(SupExtDatabase.ActDbs(), NewFil, "")
            ' The inserted image takes the window's model-space size, not the source image's pixel
            ' scale.
            SupExtBlockRec.AddImage(BlkTblRcd, NewDef, SupExtExtents3d.LowerLeft(WndExt, False), SupExtExtents3d.Width(WndExt), SupExtExtents3d.Height(WndExt))

            ' Save changes
            ActTra.Commit()

        End Using ' Transaction

    End Sub

    ''' <summary>
    ''' Brings every entity that crosses the footprint of the selected images to the top of model
    ''' space's draw order, so the images lie underneath. Each image's corners form a crossing
    ''' polygon, the image's own id is left out, and every hit is gathered before a single MoveToTop
    ''' call.
    ''' </summary>
    Public Sub FloatGeo()

        If SupExtEditor.HasImages(SupExtEditor.ActEdt()) Then

            ' Set Dynamic Help
            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

            ' Get images from drawing 
            Dim TypVal As New List(Of TypedValue)
            TypVal.Add(New TypedValue(DxfCode.Start, "IMAGE"))
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Select Images to Float Geometry ...", True)
            Dim Filtr As New SelectionFilter(TypVal.ToArray)
            Dim SRsp As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(Filtr)
            If SRsp.Status <> PromptStatus.OK Then Exit Sub

            ' List to hold reclassifying objects
            Dim ObjOid As New List(Of ObjectId)
            ' The ids are copied into a list before the transaction, so the loop does not depend
            ' on the selection result object.
            Dim ImgOid As New List(Of ObjectId)(SRsp.Value.GetObjectIds)

            ' Avoid errors with begin/end
            Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction

                ' Get drawing order object 
                Dim BlkTblRcd As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
                ' The draw order table belongs to model space and is opened for write so the
                ' collected ids can be moved in one call.
                Dim DwgOrdTab As DrawOrderTable = ActTra.GetObject(BlkTblRcd.DrawOrderTableId, OpenMode.ForWrite)

                ' Process selected images 
                For Each TilOid As ObjectId In ImgOid
                    ' The footprint comes from SupExtRasterRef.Corners of the image as it
                    ' currently lies. Unlike AlignFloat, nothing is moved first.
                    Dim RasCor As List(Of Point3d) = SupExtRasterRef.Corners(CType(TilOid.GetObject(OpenMode.ForRead), RasterImage))
                    Dim GeoVal As New List(Of TypedValue)
                    GeoVal.Add(New TypedValue(DxfCode.Start, "*"))
                    Dim GeoFlt As New SelectionFilter(GeoVal.ToArray)
                    Dim SSpRes As PromptSelectionResult = _
                        (SupExtEditor.ActEdt().SelectCrossingPolygon( _
                        SupExtPoint3d.ToCollection(RasCor), GeoFlt))
                    If SSpRes.Status = PromptStatus.OK Then

                        ' Add objects to top list
                        For Each EntOid As ObjectId In SSpRes.Value.GetObjectIds
                            ' The image lies inside its own footprint and is excluded so it stays
                            ' below the geometry.
                            If Not EntOid.Equals(TilOid) Then
                                SupExtObjectId.CheckAdd(ObjOid, EntOid)
                            End If
                        Next
                    End If
                Next TilOid

                ' Move objects to top
                If ObjOid.Count > 0 Then
                    ' MoveToTop runs only when something was found.
                    DwgOrdTab.MoveToTop(SupExtObjectId.ToCollection(ObjOid))
                End If

                ' Finished 
                ActTra.Commit()
            End Using ' ActTra
        Else
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Current Drawing Contains No Images !!!", True)
        End If
    End Sub

    ''' <summary>
    ''' Places a multi-line text label at the centre of each selected image. The label has four
    ''' paragraphs: the reference name, the file's folder, the file name, and the image width and
    ''' height joined by "x".
    ''' </summary>
    Public Sub InfoLabel()

        If SupExtEditor.HasImages(SupExtEditor.ActEdt()) Then

            ' Set Dynamic Help
            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

            ' Get images to label
            Dim TypVal As New List(Of TypedValue)
            TypVal.Add(New TypedValue(DxfCode.Start, "IMAGE"))
            SupExtEditor.ActEdt().WriteMessage(vbLf & "DS> Select Images to Process ...")
            Dim Filtr As New SelectionFilter(TypVal.ToArray)
            Dim SSpRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(Filtr)
            If SSpRes.Status <> PromptStatus.OK Then Exit Sub

            Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
                Dim BlkTblRcd As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
                For Each ImgOid As ObjectId In SSpRes.Value.GetObjectIds

                    ' Get image reference and definition
                    Dim ImgRef As RasterImage = ImgOid.GetObject(OpenMode.ForRead)
                    Dim ImgDef As RasterImageDef = ImgRef.ImageDefId.GetObject(OpenMode.ForWrite)

                    ' Build content string 
                    Dim RefStr As String = ImgRef.Name
                    ' In MText contents \P starts a new paragraph and a single backslash begins a
                    ' format code, so the folder's backslashes are doubled to appear literally.
                    RefStr = RefStr & "\P" & Path.GetDirectoryName(ImgDef.ActiveFileName).Replace("\", "\\")
                    RefStr = RefStr & "\P" & Path.GetFileName(ImgDef.ActiveFileName)
                    RefStr = RefStr & "\P" & ImgRef.ImageWidth & "x" & ImgRef.ImageHeight

                    ' Build Mtext entity
                    Dim RefTxt As New MText
                    RefTxt.SetDatabaseDefaults()
                    ' Middle-centre attachment at the centroid of the four corners keeps the label
                    ' centred over the image whatever its size.
                    RefTxt.Attachment = AttachmentPoint.MiddleCenter
                    RefTxt.Location = SupExtPoint3d.Centroid(SupExtRasterRef.Corners(ImgRef), GenShared.CentroidMethod.Standard)
                    RefTxt.Contents = RefStr
                    BlkTblRcd.AppendEntity(RefTxt)
                    ActTra.AddNewlyCreatedDBObject(RefTxt, True)

                Next ImgOid
                ActTra.Commit()

            End Using ' ActTra

        Else ' HasImages
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Current Drawing Contains No Images !!!", True)
        End If

    End Sub

    ''' <summary>
    ''' Lists the selected images in a grid: name, folder, file, pixel width and height, colour
    ''' depth and the four corners. The rows are sorted by name in ascending order, and the grid is
    ''' handed to SupExtDataGrid.PromptOutput.
    ''' </summary>
    Public Sub InfoList()

        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' Get images to list
        Dim TypVal As New List(Of TypedValue)
        TypVal.Add(New TypedValue(DxfCode.Start, "IMAGE"))
        SupExtEditor.ActEdt().WriteMessage(vbLf & "DS> Select Images to Process ...")
        Dim Filtr As New SelectionFilter(TypVal.ToArray)
        Dim SSpRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(Filtr)
        If SSpRes.Status <> PromptStatus.OK Then Exit Sub

        ' The grid is never shown as a form here. It only collects rows for the output helper and
        ' is disposed afterwards.
        Using ImgGrd As New DataGridView
            ImgGrd.AllowUserToAddRows = False
            ImgGrd.RowHeadersVisible = False

            ImgGrd.Columns.Add("C0", "Name")
            ImgGrd.Columns.Add("C1", "Path")
            ImgGrd.Columns.Add("C2", "File")
            ImgGrd.Columns.Add("C3", "Width")
            ImgGrd.Columns.Add("C4", "Height")
            ImgGrd.Columns.Add("C5", "Color")
            ImgGrd.Columns.Add("C6", "Point1")
            ImgGrd.Columns.Add("C7", "Point2")
            ImgGrd.Columns.Add("C8", "Point3")
            ImgGrd.Columns.Add("C9", "Point4")

            Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
                Dim BlkTblRcd As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
                Dim RowHdl As Integer

                For Each ImgOid As ObjectId In SSpRes.Value.GetObjectIds
                    Dim ImgRef As RasterImage = ImgOid.GetObject(OpenMode.ForRead)
                    Dim ImgDef As RasterImageDef = ImgRef.ImageDefId.GetObject(OpenMode.ForWrite)
                    Dim ImgCrn As List(Of Point3d) = SupExtRasterRef.Corners(ImgRef)

                    ' Rows.Add returns the new row's index, which addresses each cell by column
                    ' number and row.
                    RowHdl = ImgGrd.Rows.Add()
                    ImgGrd.Item(0, RowHdl).Value = ImgRef.Name
                    ImgGrd.Item(1, RowHdl).Value = Path.GetDirectoryName(ImgDef.ActiveFileName)
                    ImgGrd.Item(2, RowHdl).Value = Path.GetFileName(ImgDef.ActiveFileName)
                    ' Width and height are the definition's pixel size, not the reference's size
                    ' in the drawing.
                    ImgGrd.Item(3, RowHdl).Value = ImgDef.Size.X
                    ImgGrd.Item(4, RowHdl).Value = ImgDef.Size.Y
                    ' Colour depth is shown with a bpp suffix, for example 24bpp.
                    ImgGrd.Item(5, RowHdl).Value = ImgDef.ColorDepth & "bpp"
                    ' The four corners are written as X,Y with two decimals, in the order
                    ' SupExtRasterRef.Corners returns them.
                    ImgGrd.Item(6, RowHdl).Value = SupExtPoint3d.ToStringXY(ImgCrn.Item(0), "0.00")
                    ImgGrd.Item(7, RowHdl).Value = SupExtPoint3d.ToStringXY(ImgCrn.Item(1), "0.00")
                    ImgGrd.Item(8, RowHdl).Value = SupExtPoint3d.ToStringXY(ImgCrn.Item(2), "0.00")
                    ImgGrd.Item(9, RowHdl).Value = SupExtPoint3d.ToStringXY(ImgCrn.Item(3), "0.00")
                Next ImgOid

                ActTra.Commit()

            End Using ' ActTra

            ' Sorting by column 0 with "A" orders rows by the Name column, ascending.
            GenDataGrid.Sort(ImgGrd, 0, "A")
            Call SupExtDataGrid.PromptOutput(ImgGrd)

        End Using ' ImgGrd
    End Sub

    ''' <summary>
    ''' Opens a picked image's source file in the application registered to edit its file type. A
    ''' missing file does nothing. An extension with no registered edit command gets a message.
    ''' </summary>
    Public Sub LaunchEditor()

        If SupExtEditor.HasImages(SupExtEditor.ActEdt()) Then

            ' Get first reference
            Dim EntOpt As New PromptEntityOptions(vbCrLf & _
                "DS> Select Image Object:")
            EntOpt.SetRejectMessage(vbCrLf & _
                "Select only IMAGE objects !!!")
            ' AddAllowedClass with the exact-match flag rejects any pick that is not a
            ' RasterImage.
            EntOpt.AddAllowedClass(GetType(RasterImage), True)
            Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(EntOpt)
            If EntRes.Status <> PromptStatus.OK Then Exit Sub

            ' Begin transaction
            Using ActTra As Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument. _
            Database.TransactionManager.StartTransaction()
                Dim RasImg As RasterImage = ActTra.GetObject(EntRes.ObjectId, OpenMode.ForRead)
                ' The definition is opened with the open-erased flag set, and its SourceFileName
                ' is used rather than its ActiveFileName.
                Dim RasDef As RasterImageDef = ActTra.GetObject(RasImg.ImageDefId, OpenMode.ForRead, True)
                Dim ImgFil As String = RasDef.SourceFileName

                ' File Exists?                   
                If File.Exists(ImgFil) Then

                    ' Get extension
                    Dim ImgExt As String = Path.GetExtension(ImgFil).Replace(".", "")
                    ' ApplicationForExtension returns an empty string on any failure, so
                    ' GenStrings.IsValid decides between launching and reporting.
                    Dim EdtApp As String = ApplicationForExtension(ImgExt)
                    If GenStrings.IsValid(EdtApp) Then ' Has assigned application 
                        ' Disposing the Process object only releases its handle. The launched
                        ' editor keeps running after the Using block ends.
                        Using ActPro As New Process
                            With ActPro
                                ' The file path is wrapped in double quotes so a path containing
                                ' spaces reaches the editor as one argument.
                                .StartInfo.Arguments = GenStrings.InQuotes(ImgFil, """")
                                .StartInfo.FileName = EdtApp
                                .Start()
                            End With
                        End Using ' ActPro
                    Else
                        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> No Editor Application Defined For [" & ImgExt.ToUpper & "] Extension !!!", True)

                    End If ' IsValid
                End If ' File.Exists
            End Using ' Transaction
        Else
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Current Drawing Contains No Images !!!", True)
        End If

    End Sub

    ''' <summary>
    ''' This writes the selected images (the pick-first set when there is one) to a PDF file, one
    ''' page for each image file, the page the size of the image (a pixel to a point).
    ''' </summary>
    Public Sub PdfExport()

        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' When SupExtEditor.HasImages reports no images, the command only prints a message and
        ' shows no dialog.
        If SupExtEditor.HasImages(SupExtEditor.ActEdt()) Then

            ' Get images to export
            Dim SetVal As New List(Of TypedValue)
            SetVal.Add(New TypedValue(DxfCode.Start, "IMAGE"))
            SupExtEditor.ActEdt().WriteMessage(vbLf & "DS> Select Images to Export ...")
            Dim SelPrr As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(New SelectionFilter(SetVal.ToArray))
            If SelPrr.Status <> PromptStatus.OK Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> No Images Selected !!!", True)
                Exit Sub
            End If

            ' Each image file once, in selection order
            Dim ImgFls As New List(Of String)
            Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
                For Each ImgOid As ObjectId In SelPrr.Value.GetObjectIds
                    Dim ImgDef As RasterImageDef = CType(ImgOid.GetObject(OpenMode.ForRead), RasterImage).ImageDefId.GetObject(OpenMode.ForRead)
                    ' Files are compared by ActiveFileName. A file shared by several references
                    ' gives one page, and files missing from disk are skipped without a message,
                    ' so the page count can be smaller than the selection.
                    If File.Exists(ImgDef.ActiveFileName) AndAlso Not ImgFls.Contains(ImgDef.ActiveFileName) Then ImgFls.Add(ImgDef.ActiveFileName)
                Next ImgOid
                ActTra.Commit()
            End Using

            ' Pick the PDF file, the last one is the default
            Using PdfSav As New SaveFileDialog
                PdfSav.Filter = "Portable Document Format (*.pdf)|*.pdf"
                PdfSav.Title = "Export Images to PDF"
                ' The last exported path is kept in the registry and offered as the dialog's
                ' starting name. It is stored again after a confirmed choice.
                PdfSav.FileName = CStr(GenRegistry.RegGetValue("ToolPac", "ImgPdfExp", "PdfFil", ""))
                If PdfSav.ShowDialog <> DialogResult.OK Then Exit Sub
                GenRegistry.RegPutValue("ToolPac", "ImgPdfExp", "PdfFil", PdfSav.FileName)

                ' One page per image, the picture filling it
                Dim PdfDoc As New UglyToad.PdfPig.Writer.PdfDocumentBuilder
                For Each ImgFil As String In ImgFls
                    ' Each file is loaded and re-encoded as PNG in memory, because AddPng takes
                    ' PNG bytes. Both the bitmap and the stream are disposed per page.
                    Using ImgBmp As Bitmap = GenImage.LoadByStream(ImgFil), PngStr As New MemoryStream
                        ImgBmp.Save(PngStr, Imaging.ImageFormat.Png)
                        ' The page size and the picture rectangle both use the pixel dimensions,
                        ' so the picture fills the page. For example, an 800 by 600 image gives an
                        ' 800 by 600 point page.
                        PdfDoc.AddPage(ImgBmp.Width, ImgBmp.Height).AddPng(PngStr.ToArray, New UglyToad.PdfPig.Core.PdfRectangle(0, 0, ImgBmp.Width, ImgBmp.Height))
                    End Using
                Next ImgFil
                ' Build returns the whole document as bytes, and File.WriteAllBytes replaces any
                ' existing file at the chosen path.
                File.WriteAllBytes(PdfSav.FileName, PdfDoc.Build())
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Total of (" & ImgFls.Count.ToString & ") Images Exported to " & PdfSav.FileName, True)
            End Using

        Else
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Current Drawing Contains No Images !!!", True)
        End If

    End Sub

    Public Sub PdfTools()

    End Sub

    ''' <summary>
    ''' Applies one pixel operation to every selected image and writes each result to a new, freshly
    ''' named file next to the old one. The choice is made in two steps: a group (Color, Extents or
    ''' Other), then an operation within it. Each answer is stored in the registry as the next
    ''' default. Both the old and new file names are recorded through PostImageUpdate before the
    ''' definition receives the new file.
    ''' </summary>
    Public Sub Processor()

        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' Get images to be processed
        Dim SetVal As New List(Of TypedValue)
        SetVal.Add(New TypedValue(DxfCode.Start, "IMAGE"))
        SupExtEditor.ActEdt().WriteMessage(vbLf & "DS> Select Images to Process ...")
        Dim SelFlt As New SelectionFilter(SetVal.ToArray)
        Dim SelPrr As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(SelFlt)
        If SelPrr.Status <> PromptStatus.OK Then Exit Sub
        ' The count of selected ids sets the progress range for the processing loop.
        Dim ImgLst As New List(Of ObjectId)(SelPrr.Value.GetObjectIds)

        ' Build prompt and get keyword
        Dim PkwOpt As New PromptKeywordOptions(vbCrLf & "DS> Primary Option:")
        PkwOpt.Keywords.Add("Color")
        PkwOpt.Keywords.Add("Extents")
        PkwOpt.Keywords.Add("Other")
        PkwOpt.Keywords.Default = CStr(GenRegistry.RegGetValue("ToolPac", "RasMulPrc", "PriOpt", "Color"))
        Dim PkwRes As PromptResult = SupExtEditor.ActEdt().GetKeywords(PkwOpt)
        ' Pressing Enter (status None) is accepted like a typed keyword. Any other status ends the
        ' command.
        If Not (PkwRes.Status = PromptStatus.OK Or PkwRes.Status = PromptStatus.None) Then Exit Sub

        ' Local variables
        Dim ProVal As String = ""
        ' Initialize progress Timer
        Dim ProTim As DateTime = DateAndTime.Now
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Applying Process ... ", False)
        GenSystem.DoEvents()

        ' Set default and get option
        GenRegistry.RegPutValue("ToolPac", "RasMulPrc", "PriOpt", PkwRes.StringResult)
        ' Each group asks its own question and stores the answer under its own registry value. If
        ' that second prompt is cancelled, ProVal stays empty, no operation below matches, and
        ' each bitmap is saved unchanged to a new file.
        Select Case PkwRes.StringResult
            Case "Color"
                Dim PkwOpt2 As New PromptKeywordOptions(vbCrLf & "DS> Color Option:")
                PkwOpt2.Keywords.Add("Grayscale")
                PkwOpt2.Keywords.Add("Mono")
                PkwOpt2.Keywords.Add("Negative")
                PkwOpt2.Keywords.Add("Sepia")
                PkwOpt2.Keywords.Add("Transparent")
                PkwOpt2.Keywords.Default = CStr(GenRegistry.RegGetValue("ToolPac", "RasMulPrc", "ColOpt", "Grayscale"))
                Dim PkwRes2 As PromptResult = SupExtEditor.ActEdt().GetKeywords(PkwOpt2)
                ' Both OK and None are accepted, the same as for the group prompt.
                If PkwRes2.Status = PromptStatus.OK Or PkwRes2.Status = PromptStatus.None Then
                    ProVal = PkwRes2.StringResult
                    GenRegistry.RegPutValue("ToolPac", "RasMulPrc", "ColOpt", PkwRes2.StringResult)
                End If

            Case "Extents"
                Dim PkwOpt2 As New PromptKeywordOptions(vbCrLf & "DS> Extents Option:")
                PkwOpt2.Keywords.Add("Autocrop")
                PkwOpt2.Keywords.Add("Horizontal")
                PkwOpt2.Keywords.Add("Vertical")
                PkwOpt2.Keywords.Default = CStr(GenRegistry.RegGetValue("ToolPac", "RasMulPrc", "ExtOpt", "Autocrop"))
                Dim PkwRes2 As PromptResult = SupExtEditor.ActEdt().GetKeywords(PkwOpt2)
                If PkwRes2.Status = PromptStatus.OK Or PkwRes2.Status = PromptStatus.None Then
                    GenRegistry.RegPutValue("ToolPac", "RasMulPrc", "ExtOpt", PkwRes2.StringResult)
                    ProVal = PkwRes2.StringResult
                End If

            Case "Other"
                Dim PkwOpt2 As New PromptKeywordOptions(vbCrLf & "DS> Other Option:")
                PkwOpt2.Keywords.Add("Edges")
                PkwOpt2.Keywords.Default = CStr(GenRegistry.RegGetValue("ToolPac", "RasMulPrc", "OthOpt", "Edges"))
                Dim PkwRes2 As PromptResult = SupExtEditor.ActEdt().GetKeywords(PkwOpt2)
                If PkwRes2.Status = PromptStatus.OK Or PkwRes2.Status = PromptStatus.None Then
                    GenRegistry.RegPutValue("ToolPac", "RasMulPrc", "OthOpt", PkwRes2.StringResult)
                    ProVal = PkwRes2.StringResult
                End If

        End Select

        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            SupExtEditor.ProgressInit(SupExtEditor.ActEdt(), "Processing:", ImgLst.Count)
            ' Process images
            For Each ImgOid As ObjectId In SelPrr.Value.GetObjectIds
                Dim ImgRef As RasterImage = ImgOid.GetObject(OpenMode.ForRead)
                Dim ImgDef As RasterImageDef = ImgRef.ImageDefId.GetObject(OpenMode.ForWrite)
                ' The operations below change this bitmap in place, and the changed bitmap is what
                ' gets saved.
                Dim ImgBmp As Bitmap = ExtRasterDef.GetBitmap(ImgDef)

                ' Select process to run 
                Select Case ProVal
                    Case "Autocrop"
                        GenImage.AutoCrop(ImgBmp)
                    Case "Edges"
                        GenImage.EdgeDetect(ImgBmp)
                    Case "Grayscale"
                        GenImage.GrayScale(ImgBmp)
                    Case "Horizontal"
                        ' RotateNoneFlipX mirrors the image left to right.
                        ImgBmp.RotateFlip(RotateFlipType.RotateNoneFlipX)
                    Case "Mono"
                        GenImage.BlackWhite(ImgBmp, 0.5)
                    Case "Negative"
                        GenImage.Negative(ImgBmp)
                    Case "Sepia"
                        GenImage.SepiaTone(ImgBmp)
                    Case "Transparent"
                        GenImage.Transparent(ImgBmp)
                    Case "Vertical"
                        ' Rotating 180 degrees and then flipping across X equals a top-to-bottom
                        ' flip.
                        ImgBmp.RotateFlip(RotateFlipType.Rotate180FlipX)
                End Select

                ' Save changes
                PostImageUpdate(ImgDef.ObjectId, ImgDef.ActiveFileName)
                ' The current file is recorded first, then a new name is made so the original file
                ' is never overwritten. For example, map.png becomes map.<key>.png through
                ' NewImageName.
                Dim NewFile As String = NewImageName(ImgDef.ActiveFileName)
                ' The definition's entry in AppSupport.AppImgDic now lists both the old and new
                ' file names.
                PostImageUpdate(ImgDef.ObjectId, NewFile)
                ' The file is written before ExtRasterDef.SetBitmap is handed its name, so the
                ' file exists when the definition is pointed at it.
                GenImage.SaveByStream(ImgBmp, NewFile)
                ExtRasterDef.SetBitmap(ImgDef, NewFile)
                SupExtEditor.ProgressBump(SupExtEditor.ActEdt())

            Next ImgOid
            SupExtEditor.ProgressStop(SupExtEditor.ActEdt())

            ActTra.Commit()

        End Using   ' db transaction

        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Applying Process ... " & DateAndTime.Now.Subtract(ProTim).TotalSeconds.ToString("0.00 Seconds"), True)
        GenSystem.DoEvents()

    End Sub

    ''' <summary>
    ''' Purges image definitions chosen from a list, together with every reference to them.
    ''' References whose definition id is null are removed too. The image dictionary supplies names
    ''' and files for the pick list. Every block table record is then scanned for RasterImage
    ''' entities, and the chosen definitions are erased last. The message reports the two counts
    ''' separately.
    ''' </summary>
    Public Sub PurgeByDefs()

        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' The dictionary to hold raster names
        Dim AllImgDic As New Dictionary(Of String, String)
        Dim ImgDicOid As ObjectId
        Dim ImgDicDB As DBDictionary
        Dim OrpDefs As New List(Of ObjectId)
        Dim ImgBlkCnt As Integer
        Dim ImgDefCnt As Integer
        Dim BlkTbl As BlockTable
        Dim ObjOid As ObjectId

        ' Avoid errors with Begin/End
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction

            ' Get needed block table and other objects
            ImgDicOid = RasterImageDef.GetImageDictionary(SupExtDatabase.ActDbs())
            ' When the drawing has no image dictionary, only a message is shown.
            If ImgDicOid.IsValid Then

                ' Add value defs to dictionary
                ImgDicDB = ImgDicOid.GetObject(OpenMode.ForRead)
                For Each DicEnt As DictionaryEntry In ImgDicDB
                    Dim ImgDef As RasterImageDef = DicEnt.Value.GetObject(OpenMode.ForRead)
                    ' The dictionary key is the image's name in the drawing, and the value is its
                    ' active file, shown next to the name in the selection list.
                    Call AllImgDic.Add(CType(DicEnt.Key, String), ImgDef.ActiveFileName)
                Next DicEnt

                ' Add references to list
                If AllImgDic.Count > 0 Then
                    ' Ask user for a list of definitions
                    Dim RtnSel As String = GenSelectMod.SelectItem("Raster Definitions", AllImgDic, True)
                    If GenStrings.IsValid(RtnSel) Then
                        ' GenSelectMod.SelectItem returns the chosen keys joined with "¦". Each
                        ' part is looked up in the image dictionary to get the definition's id.
                        Dim ImgSel As New List(Of String)(RtnSel.Split("¦"c))
                        For Each ImgStr As String In ImgSel
                            OrpDefs.Add(ImgDicDB.Item(ImgStr))
                        Next
                    End If
                End If

                ' Get block table from database
                ObjOid = SupExtDatabase.ActDbs().BlockTableId
                BlkTbl = CType(ObjOid.GetObject(OpenMode.ForWrite), BlockTable)

                ' Every block table record is scanned, which covers model space, paper space
                ' layouts and block definitions, so no reference is left pointing at an erased
                ' definition.
                For Each BlkOid As ObjectId In BlkTbl

                    ' Get block record object
                    Dim BlkTblRcd As BlockTableRecord = ActTra.GetObject(BlkOid, OpenMode.ForWrite)
                    For Each EntOid As ObjectId In BlkTblRcd
                        Dim DbObjEnt As Entity = ActTra.GetObject(EntOid, OpenMode.ForWrite)

                        ' Is it an image reference?
                        If TypeOf (DbObjEnt) Is RasterImage Then
                            Dim ImgTil As RasterImage = DbObjEnt
                            ObjOid = ImgTil.ImageDefId

                            ' Are we null
                            If ObjOid.IsNull Then
                                ' A reference with a null definition id is erased whatever the
                                ' user chose, and it is counted as orphaned.
                                ImgTil.Erase()
                                ImgBlkCnt += 1
                            Else   ' Goes to a definition
                                ' References to a chosen definition are erased and counted as
                                ' referenced.
                                If OrpDefs.Contains(ImgTil.ImageDefId) Then
                                    ImgTil.Erase()
                                    ImgDefCnt += 1
                                End If
                            End If ' IsNull 
                        End If ' is of type 
                    Next EntOid
                Next

                ' Erase definitions 
                For Each DefOid As ObjectId In OrpDefs
                    ' Definitions are erased only after all their references have been removed.
                    Dim ImgDef As RasterImageDef = DefOid.GetObject(OpenMode.ForWrite)
                    ImgDef.Erase()
                Next ' DefOid

                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Total of (" & ImgDefCnt & ") Referenced, (" & ImgBlkCnt & ") Orphaned Images Removed", True)

            Else ' Dictionary Exists
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Current Drawing Contains No Images !!!", True)
            End If

            ActTra.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Unloads and then loads every image definition in the active drawing, so each one reads its
    ''' file from disk again. The document is locked for the changes, which AutoCAD needs when a
    ''' database is modified outside a command's own document context.
    ''' </summary>
    Public Sub ReloadAll()
        Dim ImgDicDB As DBDictionary

        'Access database of current drawing
        Dim ActDwg As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database

        ' Begin Transaction
        Using ActTra As Transaction = ActDwg.TransactionManager.StartTransaction

            ' Lock active document
            Using ActDoc As DocumentLock = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument

                ' All images definitions
                Dim ImgDicOid As ObjectId = RasterImageDef.GetImageDictionary(ActDwg)
                ImgDicDB = ImgDicOid.GetObject(OpenMode.ForRead)
                For Each DicEnt As DictionaryEntry In ImgDicDB
                    ' Each dictionary value is an ObjectId, cast here so the definition can be
                    ' opened for write.
                    Dim ImgDef As RasterImageDef = CType(DicEnt.Value, ObjectId).GetObject(OpenMode.ForWrite)

                    ' reload raster definition
                    ImgDef.Unload(True)
                    ' Loading straight after the unload reads the file's current contents.
                    ImgDef.Load()

                Next

            End Using
            ActTra.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Scales and then rotates each selected image about a control point. The control point is
    ''' either the image's Position or one of its four corners.
    ''' </summary>
    Public Sub ScaleRotate()
        ' Control point options
        '   Insertion
        '   LowerLeft
        '   LowerRight
        '   UpperLeft
        '   UpperRight

        If SupExtEditor.HasImages(SupExtEditor.ActEdt()) Then

            ' Set Dynamic Help
            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

            ' Get images to be rotated
            Dim TypStr As New List(Of TypedValue)
            TypStr.Add(New TypedValue(DxfCode.Start, "IMAGE"))
            SupExtEditor.ActEdt().WriteMessage(vbLf + "DS> Select Images to Process ...")
            Dim SelFlt As New SelectionFilter(TypStr.ToArray)
            Dim SelPrr As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(SelFlt)
            If SelPrr.Status <> PromptStatus.OK Then Exit Sub

            ' Get control point and exit if cancelled
            Dim PkwOpt As New PromptKeywordOptions(vbCrLf + "DS> Control Point:")
            ' The capital letters in each keyword set its shortcut, I, L, R, U or T. StringResult
            ' keeps the case as declared, which is why the comparison below lower-cases it.
            PkwOpt.Keywords.Add("Insertion")
            PkwOpt.Keywords.Add("lowerLeft")
            PkwOpt.Keywords.Add("lowerRight")
            PkwOpt.Keywords.Add("Upperleft")
            PkwOpt.Keywords.Add("upperrighT")
            PkwOpt.Keywords.Default = "Insertion"
            Dim PkwRes As PromptResult = SupExtEditor.ActEdt().GetKeywords(PkwOpt)
            If PkwRes.Status <> PromptStatus.OK Then Exit Sub

            ' Get scale factor
            Dim DouOp1 As New PromptDoubleOptions(vbCrLf + "DS> Scale Factor:")
            ' Zero and negative scales are refused at the prompt, and pressing Enter takes 1.
            DouOp1.AllowZero = False
            DouOp1.AllowNegative = False
            DouOp1.AllowNone = True
            DouOp1.DefaultValue = 1.0
            Dim DouRes As PromptDoubleResult = SupExtEditor.ActEdt().GetDouble(DouOp1)
            If DouRes.Status <> PromptStatus.OK Then Exit Sub
            Dim SclFac As Double = DouRes.Value

            ' Prompt for rotation
            Dim DouOp2 As New PromptDoubleOptions(vbCrLf + "DS> Rotation Angle:")
            ' The angle is in degrees, because it is converted with GenDouble.ToRadians. Negative
            ' values are allowed, and Enter takes 0.
            DouOp2.AllowNone = True
            DouOp2.DefaultValue = 0.0
            Dim DouRe2 As PromptDoubleResult = SupExtEditor.ActEdt().GetDouble(DouOp2)
            If DouRe2.Status <> PromptStatus.OK Then Exit Sub
            Dim RotAng As Double = DouRe2.Value

            ' The tests are exact. A scale of exactly 1 and an angle of exactly 0 are each
            ' skipped, and when both hold no transaction is opened.
            If SclFac.Equals(1) AndAlso RotAng.Equals(0) Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Scale = 1.0, Rotation = 0.0, Nothing To Do !!!", True)
            Else
                Dim SclPnt As New Point3d
                Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
                    For Each ImgOid As ObjectId In SelPrr.Value.GetObjectIds
                        Dim RasImg As RasterImage = ImgOid.GetObject(OpenMode.ForWrite)
                        ' Position is the fallback, so Insertion, which has no case of its own,
                        ' pivots on the image's insertion point.
                        SclPnt = RasImg.Position
                        Dim ImgCrn As List(Of Point3d) = SupExtRasterRef.Corners(RasImg)

                        ' The corner indices follow SupExtRasterRef.Corners: 0 lower left, 1 upper
                        ' left, 2 upper right, 3 lower right.
                        Select Case PkwRes.StringResult.ToLower
                            Case "lowerleft"
                                SclPnt = ImgCrn(0)
                            Case "upperleft"
                                SclPnt = ImgCrn(1)
                            Case "upperright"
                                SclPnt = ImgCrn(2)
                            Case "lowerright"
                                SclPnt = ImgCrn(3)
                        End Select

                        If Not SclFac.Equals(1) Then ' Scale the image
                            ' Scaling comes before rotation, and both use the same pivot. Because
                            ' the pivot stays fixed under scaling, the rotation still turns about
                            ' the chosen point.
                            RasImg.TransformBy(Matrix3d.Scaling(SclFac, SclPnt))
                        End If
                        If Not RotAng.Equals(0) Then ' Rotate the image 
                            ' Rotation is about the world Z axis through the control point.
                            RasImg.TransformBy(Matrix3d.Rotation(GenDouble.ToRadians(RotAng), New Vector3d(0, 0, 1), SclPnt))
                        End If
                    Next ImgOid
                    ActTra.Commit()
                End Using
            End If

        Else ' HasImages
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Current Drawing Contains No Images !!!", True)
        End If

    End Sub

    ''' <summary>
    ''' Stretches the selected images separately along their own width and height directions by
    ''' multiplying the orientation's X and Y axis vectors, while the origin stays where it is.
    ''' Because the image's own axes are used, a rotated image keeps its rotation.
    ''' </summary>
    Public Sub ScaleIndependent()
        If SupExtEditor.HasImages(SupExtEditor.ActEdt()) Then

            ' Set Dynamic Help
            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

            ' Get images to be adjusted 
            Dim TypStr As New List(Of TypedValue)
            TypStr.Add(New TypedValue(DxfCode.Start, "IMAGE"))
            SupExtEditor.ActEdt().WriteMessage(vbLf + "DS> Select Images to Process ...")
            Dim Filtr As New SelectionFilter(TypStr.ToArray)
            Dim SelPrr As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(Filtr)
            If SelPrr.Status <> PromptStatus.OK Then Exit Sub

            ' Get x-scale factor
            Dim DouOp1 As New PromptDoubleOptions(vbCrLf + "DS> X-Scale Factor:")
            ' Zero and negative factors are refused, and Enter takes 1. The Y prompt below follows
            ' the same rules.
            DouOp1.AllowZero = False
            DouOp1.AllowNegative = False
            DouOp1.AllowNone = True
            DouOp1.DefaultValue = 1.0
            Dim DouRes As PromptDoubleResult = SupExtEditor.ActEdt().GetDouble(DouOp1)
            If DouRes.Status <> PromptStatus.OK Then Exit Sub
            Dim XscFac As Double = DouRes.Value

            ' Get y-scale factor 
            Dim DouOp2 As New PromptDoubleOptions(vbCrLf + "DS> Y-Scale Factor:")
            DouOp2.AllowZero = False
            DouOp2.AllowNegative = False
            DouOp2.AllowNone = True
            DouOp2.DefaultValue = 1.0
            Dim DouRe2 As PromptDoubleResult = SupExtEditor.ActEdt().GetDouble(DouOp2)
            If DouRe2.Status <> PromptStatus.OK Then Exit Sub
            Dim YscFac As Double = DouRe2.Value

            ' Have we changed anything? 
            If XscFac.Equals(1) AndAlso YscFac.Equals(1) Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Both Scales = 1.0, Nothing To Do !!!", True)
            Else

                Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
                    For Each ImgOid As ObjectId In SelPrr.Value.GetObjectIds

                        Dim RasImg As RasterImage = ImgOid.GetObject(OpenMode.ForWrite)

                        ' Create vectors for new scale factors 
                        Dim XscVec As Vector3d = RasImg.Orientation.Xaxis.MultiplyBy(XscFac)
                        ' For example, axes of (10,0) and (0,5) with an X factor of 2 and a Y
                        ' factor of 0.5 become (20,0) and (0,2.5), and the image grows away from
                        ' its origin corner.
                        Dim YscVec As Vector3d = RasImg.Orientation.Yaxis.MultiplyBy(YscFac)

                        ' Create new coordinate system
                        RasImg.Orientation = New CoordinateSystem3d(RasImg.Orientation.Origin, XscVec, YscVec)
                    Next ImgOid

                    ' All done, save changes
                    ActTra.Commit()

                End Using ' db transaction
            End If ' XscFac.Equals(1) AndAlso YscFac.Equals(1)

        Else ' HasImages
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Current Drawing Contains No Images !!!", True)
        End If
    End Sub

    ''' <summary>
    ''' Inserts chosen image files into model space, placed by their world files. For each file that
    ''' has a matching world file, the six values are read. The Y-direction terms have their sign
    ''' changed. Width and height vectors are built from the per-pixel values times the definition's
    ''' pixel size, and the origin is then shifted from the upper-left pixel centre using AngleFromX
    ''' and PolarPoint. Files without a world file are reported and skipped.
    ''' </summary>
    Public Sub WorldInsert()

        Dim Filtr As String
        Dim WldPth As String
        Dim FilExt As String
        Dim NamStr As String
        Dim FilExn As String
        Dim FilNam As String
        Dim RasCfg As String
        Dim LinSeg As LineSegment3d

        ' Get images to be inserted in the drawing
        Using ImgSel As New OpenFileDialog
            Filtr = "All Supported Formats|*.bmp;*.gif;*.jpg;*.png;*.tif|"
            Filtr = Filtr & "Windows Bitmap (*.bmp)|*.bmp|"
            Filtr = Filtr & "CompuServe Gif (*.gif)|*.gif|"
            Filtr = Filtr & "Joint Photographic Experts Group (*.jpg)|*.jpg|"
            Filtr = Filtr & "Portable Network Graphics (*.png)|*.png|"
            Filtr = Filtr & "LizardTech MrSID Images (*.sid)|*.sid|"
            Filtr = Filtr & "Tagged Image File (*.tif)|*.tif"
            ImgSel.Filter = Filtr
            ImgSel.Title = "Select Image Files"
            ImgSel.Multiselect = True
            If ImgSel.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                ' Make sure user wants to load the images 
                Dim RasLdk As New PromptKeywordOptions("DS> Load Image Definition (Slower): ")
                ' Enter is accepted and an empty answer ends the command. Only the answer "Yes"
                ' loads newly created definitions, and existing definitions are left as they are.
                RasLdk.AllowNone = True
                RasLdk.Keywords.Add("Yes")
                RasLdk.Keywords.Add("No")
                RasLdk.Keywords.Default = "Yes"
                Dim RasRes As PromptResult = SupExtEditor.ActEdt().GetKeywords(RasLdk)
                If Not (RasRes.Status = PromptStatus.OK Or RasRes.Status = PromptStatus.None) Then Exit Sub
                RasCfg = RasRes.StringResult
                If Not GenStrings.IsValid(RasCfg) Then Exit Sub

                ' Set some working flag
                Dim RasCnt As Integer = 0

                ' Save database for easy access
                Dim ActDwg As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database

                ' Begin db transaction
                Using ActTra As Transaction = ActDwg.TransactionManager.StartTransaction()

                    ' Iterate through file list
                    Dim ImgLst As String() = ImgSel.FileNames
                    For Each ImgFil As String In ImgLst

                        ' Set local properties
                        FilExt = Path.GetExtension(ImgFil)
                        NamStr = ImgFil.Replace(FilExt, "")
                        ' The world-file extension keeps the dot and first letter, adds the third
                        ' letter, then appends "w". For example, .tif gives .tf plus w, which is
                        ' .tfw, and .png gives .pgw.
                        FilExn = FilExt.Substring(0, 2) & FilExt.Substring(3, 1)
                        WldPth = ImgFil.Replace(FilExt, "") & FilExn.ToLower & "w"

                        ' Does the world file exist?
                        If File.Exists(WldPth) Then

                            ' Save name to add image 
                            FilNam = ImgFil

                            ' Get values from existing world file and save to list
                            Dim AffDat As List(Of String) = ReadWorldFile(WldPth)
                            ' The six values are read in world-file order: x step per pixel, its y
                            ' part, the x part of the row step, y step per row, then the origin X
                            ' and Y. Each trimmed line is converted to Double with Visual Basic's
                            ' implicit conversion, which follows the current culture.
                            Dim AfXaxX As Double = Trim(AffDat(0))      ' X affine value in x-axis direction
                            Dim AfXaxY As Double = Trim(AffDat(1))      ' Y affine value in x-axis direction
                            Dim AfYaxX As Double = Trim(AffDat(2))      ' X affine value in y-axis direction
                            Dim AfYaxY As Double = Trim(AffDat(3))      ' Y affine value in y-axis direction
                            Dim AfOrgX As Double = Trim(AffDat(4))      ' X coordinate of the center of the upper left cell
                            Dim AfOrgY As Double = Trim(AffDat(5))      ' Y coordinate of the center of the upper left cell

                            ' An AutoCAD exception for one file is caught and ignored, so that
                            ' file is skipped, not counted, and the remaining files are still
                            ' processed.
                            Try

                                ' Get dictionary of all references
                                Dim ImgDicOid As ObjectId = RasterImageDef.GetImageDictionary(ActDwg)

                                ' Make sure it is valid
                                If ImgDicOid.IsNull Then
                                    ' Create image dictionary if it doesnt exist
                                    ImgDicOid = RasterImageDef.CreateImageDictionary(ActDwg)
                                End If

                                ' Add new raster image to dictionary
                                Dim ImgDicDB As DBDictionary = ActTra.GetObject(ImgDicOid, OpenMode.ForWrite)
                                ' The definition key is the upper-cased base name. A second file
                                ' with the same base name, from another folder, reuses the
                                ' definition already stored under that key.
                                Dim ImgDefKey As String = UCase(Path.GetFileNameWithoutExtension(FilNam))
                                Dim ImgDefEnt As RasterImageDef = Nothing
                                Dim ImgDefOid As ObjectId = ObjectId.Null

                                ' Make sure image is not already in the drawing
                                If ImgDicDB.Contains(ImgDefKey) Then
                                    ' The existing definition is opened for write and reused. It
                                    ' is not reloaded, whatever was answered at the load prompt.
                                    ImgDefOid = ImgDicDB.GetAt(ImgDefKey)
                                    ImgDefEnt = ActTra.GetObject(ImgDefOid, OpenMode.ForWrite)

                                Else ' Image is not yet loaded 

                                    ' Create new definition entity
                                    ImgDefEnt = New RasterImageDef
                                    ' A new definition is registered in the image dictionary under
                                    ' the key and then, when "Yes" was chosen, loaded. Its Size
                                    ' below comes from that definition.
                                    ImgDefEnt.SourceFileName = FilNam

                                    ' Set Oid with image definition 
                                    ImgDefOid = ImgDicDB.SetAt(ImgDefKey, ImgDefEnt)

                                    ' Load definition
                                    If RasCfg = "Yes" Then
                                        ImgDefEnt.Load()
                                    End If

                                    ' Add new entity to database
                                    ActTra.AddNewlyCreatedDBObject(ImgDefEnt, True)

                                End If

                                ' Create new raster reference
                                Using ImgRefEnt As New RasterImage

                                    ' Assign definition Id to raster reference 
                                    ImgRefEnt.ImageDefId = ImgDefOid

                                    ' Check orientation settings 
                                    If AfYaxX > 0 Then
                                        ' The Y-direction terms have their sign reversed: positive
                                        ' values become negative, and zero or negative values
                                        ' become their absolute value. For example, a row step of
                                        ' -0.5 becomes 0.5. World files step downward through the
                                        ' rows, while the image orientation's Y vector points up
                                        ' from the bottom edge.
                                        AfYaxX = -AfYaxX
                                    Else
                                        AfYaxX = Math.Abs(AfYaxX)
                                    End If

                                    If AfYaxY > 0 Then
                                        AfYaxY = -AfYaxY
                                    Else
                                        AfYaxY = Math.Abs(AfYaxY)
                                    End If

                                    ' Build vectors for new coordinate system
                                    Dim InsPnt As New Point3d(AfOrgX, AfOrgY, 0)
                                    ' The width vector is the per-pixel x step times the pixel
                                    ' width. For example, 0.5 and 0 with an image 2000 pixels wide
                                    ' give (1000,0). The height vector is built the same way from
                                    ' the adjusted row terms and the pixel height.
                                    Dim WidMon As New Vector3d(AfXaxX * ImgDefEnt.Size.X, AfXaxY * ImgDefEnt.Size.X, 0)
                                    Dim HgtMon As New Vector3d(AfYaxX * ImgDefEnt.Size.Y, AfYaxY * ImgDefEnt.Size.Y, 0)

                                    ' Set raster reference orientation here
                                    ImgRefEnt.Orientation = New CoordinateSystem3d(InsPnt, WidMon, HgtMon)

                                    ' Reset orientation
                                    Dim RasCor As Point3dCollection = ImgRefEnt.GetVertices
                                    ' The first orientation is provisional. It only produces the
                                    ' corners from GetVertices, from which the final origin is
                                    ' worked out.
                                    Dim BegPnt As New Point3d()

                                    ' From corner 1 the point moves half a pixel width along the
                                    ' direction from corner 2 toward corner 1. The half width is
                                    ' half the length of the x step vector.
                                    Dim NewAng As Double = AngleFromX(RasCor(2), RasCor(1))
                                    Dim XMoney As Vector2d = New Vector2d(AfXaxX, AfXaxY)
                                    Dim NewLen As Double = XMoney.Length * 0.5
                                    BegPnt = PolarPoint(RasCor(1), NewAng, NewLen)

                                    ' Move along the side from corner 1 to corner 0
                                    LinSeg = New LineSegment3d(RasCor(1), RasCor(0))
                                    NewAng = AngleFromX(RasCor(1), RasCor(0))
                                    XMoney = New Vector2d(AfYaxY, AfYaxX)
                                    NewLen = XMoney.Length * 0.5
                                    ' The point then moves along the direction from corner 1
                                    ' toward corner 0 by twice that side's length less half a
                                    ' pixel height. For example, a side of 100 and a half height
                                    ' of 0.25 give 199.75.
                                    BegPnt = PolarPoint(BegPnt, NewAng, LinSeg.Length * 2 - NewLen)

                                    ' Set the raster reference orientation
                                    ImgRefEnt.Orientation = New CoordinateSystem3d(BegPnt, WidMon, HgtMon)

                                    ' Add new entity to drawing file
                                    Dim BlkTbl As BlockTable = ActDwg.BlockTableId.GetObject(OpenMode.ForWrite)
                                    ' Model space is looked up through the block table of the same
                                    ' database that the transaction belongs to.
                                    Dim MdlSpc As BlockTableRecord = ActTra.GetObject(BlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                                    MdlSpc.AppendEntity(ImgRefEnt)
                                    ' AssociateRasterDef is called after the reference has been
                                    ' added to the database, which links the database-resident
                                    ' reference to its definition.
                                    ActTra.AddNewlyCreatedDBObject(ImgRefEnt, True)

                                    ' Assign definition to raster reference 
                                    ImgRefEnt.AssociateRasterDef(ImgDefEnt)

                                    ' Bump number of images processed
                                    RasCnt += 1

                                End Using ' Raster image 

                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            End Try
                        Else
                            ' No World File 
                            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> [" & Path.GetFileNameWithoutExtension(ImgFil) & "] World File Not Found !!!", True)
                        End If

                    Next ' ImgFil

                    ' Save changes
                    ActTra.Commit()

                End Using ' Transaction

                ' The count covers only images actually inserted. Files without a world file, or
                ' with a caught error, are not counted.
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Total of (" & RasCnt.ToString & ") images inserted, zoom extents may be necessary.", True)
            End If ' Get images to be inserted in the drawing
        End Using ' OpenFileDialog
    End Sub

    ''' <summary>
    ''' Creates one drawing file per chosen image that has a world file. Each drawing holds only
    ''' that image, placed the same way as WorldInsert places it. It is built in a new database with
    ''' no open document, zoomed to extents, and saved beside the image with a .dwg extension.
    ''' Images without a world file are skipped without a message and are not counted.
    ''' </summary>
    Public Sub WorldMakeDwgs()

        ' Get images to be converted to drawings
        Using ImgSel As New OpenFileDialog

            Dim Filt As String = ""
            Filt = Filt & "All Supported Formats|*.bmp;*.gif;*.jpg;*.png;*.tif|"
            Filt = Filt & "Windows Bitmap (*.bmp)|*.bmp|"
            Filt = Filt & "CompuServe Gif (*.gif)|*.gif|"
            Filt = Filt & "Joint Photographic Experts Group (*.jpg)|*.jpg|"
            Filt = Filt & "Portable Network Graphics (*.png)|*.png|"
            Filt = Filt & "LizardTech MrSID Images (*.sid)|*.sid|"
            Filt = Filt & "Tagged Image File (*.tif)|*.tif"
            ImgSel.Filter = Filt
            ImgSel.Title = "Select Image Files"
            ImgSel.Multiselect = True

            If ImgSel.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                ' Set some working flag
                Dim RasCnt As Integer = 0

                ' Iterate through file list
                Dim ImgLst As String() = ImgSel.FileNames
                For Each ImgFil As String In ImgLst

                    ' Set local properties
                    Dim FilExt As String = Path.GetExtension(ImgFil)
                    Dim NamStr As String = ImgFil.Replace(FilExt, "")
                    Dim FilExn As String = FilExt.Substring(0, 2) & FilExt.Substring(3, 1)
                    ' For example, an image ending in .jpg looks for a .jgw file with the same
                    ' base name in the same folder.
                    Dim WldPth As String = ImgFil.Replace(FilExt, "") & FilExn.ToLower & "w"

                    ' Does the world file exist?
                    If File.Exists(WldPth) Then

                        ' Save name to add image 
                        Dim FilNam As String = ImgFil
                        ' For example, map.tif is saved as map.dwg next to it, replacing any
                        ' existing file of that name.
                        Dim DwgNam As String = ImgFil.Replace(Path.GetExtension(ImgFil), ".dwg")

                        ' Get values from existing world file and save to list
                        Dim AffDat As List(Of String) = ReadWorldFile(WldPth)
                        Dim AfXaxX As Double = Trim(AffDat(0))      ' X affine value in x-axis direction
                        Dim AfXaxY As Double = Trim(AffDat(1))      ' Y affine value in x-axis direction
                        Dim AfYaxX As Double = Trim(AffDat(2))      ' X affine value in y-axis direction
                        Dim AfYaxY As Double = Trim(AffDat(3))      ' Y affine value in y-axis direction
                        Dim AfOrgX As Double = Trim(AffDat(4))      ' X coordinate of the center of the upper left cell
                        Dim AfOrgY As Double = Trim(AffDat(5))      ' Y coordinate of the center of the upper left cell

                        ' Create model database 
                        Using NewDwg As New Database(True, False)
                            Using ActTra As Transaction = NewDwg.TransactionManager.StartTransaction()

                                ' Add raster image to drawing
                                Dim ImgDefKey As String = UCase(Path.GetFileNameWithoutExtension(FilNam))
                                Dim NewImgDef As New RasterImageDef
                                Dim NewImgRef As New RasterImage

                                ' Get dictionary of all image references
                                Dim ImgDicOid As ObjectId = RasterImageDef.GetImageDictionary(NewDwg)

                                ' Make sure it is valid
                                If ImgDicOid.IsNull Then
                                    ' Create image dictionary if it doesnt exist
                                    ImgDicOid = RasterImageDef.CreateImageDictionary(NewDwg)
                                End If

                                ' Add new raster image to dictionary
                                Dim ImgDicDB As DBDictionary = ActTra.GetObject(ImgDicOid, OpenMode.ForRead)

                                ' Make our new raster definition 
                                NewImgDef.SourceFileName = FilNam
                                ' The definition is always loaded here, because its pixel Size is
                                ' needed for the width and height vectors below.
                                NewImgDef.Load()

                                ' Set new raster definition
                                ImgDicDB.UpgradeOpen()
                                ' The dictionary is upgraded from read to write only when the
                                ' definition is about to be added under its key.
                                Dim NewImgOid As ObjectId = ImgDicDB.SetAt(ImgDefKey, NewImgDef)

                                ' Add new entity to database
                                ActTra.AddNewlyCreatedDBObject(NewImgDef, True)

                                ' Set the image definition Id for new raster image 
                                NewImgRef.ImageDefId = NewImgOid

                                ' Check orientation settings 
                                If AfYaxX > 0 Then
                                    ' The same sign change as in WorldInsert: positive Y-direction
                                    ' terms become negative, others become their absolute value.
                                    AfYaxX = -AfYaxX
                                Else
                                    AfYaxX = Math.Abs(AfYaxX)
                                End If

                                If AfYaxY > 0 Then
                                    AfYaxY = -AfYaxY
                                Else
                                    AfYaxY = Math.Abs(AfYaxY)
                                End If

                                ' Build vectors for new coordinate system
                                Dim InsPnt As New Point3d(AfOrgX, AfOrgY, 0)
                                ' The width and height vectors are the per-pixel steps multiplied
                                ' by the definition's pixel width and height.
                                Dim WidMon As New Vector3d(AfXaxX * NewImgDef.Size.X, AfXaxY * NewImgDef.Size.X, 0)
                                Dim HgtMon As New Vector3d(AfYaxX * NewImgDef.Size.Y, AfYaxY * NewImgDef.Size.Y, 0)

                                ' Set the raster reference orientation
                                NewImgRef.Orientation = New CoordinateSystem3d(InsPnt, WidMon, HgtMon)

                                ' Get the corners of the image
                                Dim RasCor As Point3dCollection = NewImgRef.GetVertices

                                ' Half pixel width
                                Dim WdLen As Double = New _
                                Vector2d(AfXaxX, AfXaxY).Length * 0.5

                                ' Half pixel height
                                Dim HgtLen As Double = New _
                                Vector2d(AfYaxY, AfYaxX).Length * 0.5

                                ' Move raster reference to upper left corner
                                Dim BegPnt As New Point3d()

                                ' Move along the side from corner 1 towards corner 2
                                Dim NewAng As Double = AngleFromX(RasCor(2), RasCor(1))
                                ' The corner shift uses the same two moves as WorldInsert, half a
                                ' pixel width first, then along the side from corner 1 to corner
                                ' 0.
                                BegPnt = PolarPoint(RasCor(1), NewAng, WdLen)

                                ' Move along the side from corner 1 to corner 0
                                Dim LinSeg As LineSegment3d = New _
                                    LineSegment3d(RasCor(1), RasCor(0))
                                NewAng = AngleFromX(RasCor(1), RasCor(0))
                                ' For example, a side 100 long with a half pixel height of 0.25
                                ' moves the point 199.75 along that side.
                                BegPnt = PolarPoint(BegPnt, NewAng, LinSeg.Length * 2 - HgtLen)

                                ' Set the raster reference orientation
                                NewImgRef.Orientation = New CoordinateSystem3d(BegPnt, WidMon, HgtMon)

                                ' Add new entity to drawing file
                                Dim BlkTbl As BlockTable = ActTra.GetObject(NewDwg.BlockTableId, OpenMode.ForRead)
                                Dim MdlSpc As BlockTableRecord = ActTra.GetObject(BlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                                MdlSpc.AppendEntity(NewImgRef)
                                ActTra.AddNewlyCreatedDBObject(NewImgRef, True)

                                ' Assign definition to raster reference 
                                NewImgRef.AssociateRasterDef(NewImgDef)

                                ' The commit happens before zooming and saving, so both see the
                                ' new image in the database.
                                ActTra.Commit()

                            End Using ' Transaction

                            ' Zoom out
                            GenDrawObjs.DbZoomExtents(NewDwg)

                            ' Save dwg file
                            NewDwg.SaveAs(DwgNam, DwgVersion.Current)

                        End Using ' new db drawing

                        ' Bump count
                        RasCnt += 1

                    End If ' File.Exists(WldPth)

                Next ' ImgFil

                ' The count includes only drawings actually saved.
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Total of (" & RasCnt.ToString & ") drawings created from world files.", True)

            End If ' ImgSel.ShowDialog() = System.Windows.Forms.DialogResult.OK
        End Using ' New OpenFileDialog

    End Sub

    ''' <summary>
    ''' Writes a world file beside the source file of each selected image, taking the values from
    ''' the image's PixelToModelTransform. An existing world file is copied to a .bak file first,
    ''' but only when no .bak exists yet, so the earliest backup is kept across repeated runs.
    ''' </summary>
    Public Sub WorldMakeFile()

        If SupExtEditor.HasImages(SupExtEditor.ActEdt()) Then

            ' Set user on right path
            Dim ActEdt As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

            Dim EdtMsg As String = "DS> Important: World files automatically written to the image folder ..."
            ' The message warns that world files are written into the image folder without asking.
            ActEdt.WriteMessage(vbCrLf + EdtMsg + vbCr)

            ' Begin Selection
            Dim SelFlt(0) As TypedValue
            SelFlt(0) = New TypedValue(DxfCode.Start, "IMAGE")
            Dim Filtr As New SelectionFilter(SelFlt)

            Dim SelRes As PromptSelectionResult
            SelRes = ActEdt.GetSelection(Filtr)
            ' A cancelled or empty selection writes nothing and shows no count.
            If SelRes.Status = PromptStatus.OK Then

                Dim RasCnt As Integer = 0

                ' The transaction is only used to read references and definitions. Nothing in the
                ' drawing is changed.
                Using ActTra As Transaction = _
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()

                    For Each ImgOid As ObjectId In SelRes.Value.GetObjectIds

                        ' Get image file name 
                        Dim ImgRef As RasterImage = ActTra.GetObject(ImgOid, OpenMode.ForRead)
                        ' The definition is opened with the open-erased flag set, and its
                        ' SourceFileName decides where the world file goes.
                        Dim ImgFil As String = _
                            CType(ActTra.GetObject(ImgRef.ImageDefId, OpenMode.ForRead, True), RasterImageDef).SourceFileName

                        ' Create new world file name
                        Dim FilExt As String = Path.GetExtension(ImgFil)
                        Dim NamStr As String = ImgFil.Replace(FilExt, "")
                        Dim FilExn As String = FilExt.Substring(0, 2) & FilExt.Substring(3, 1)
                        ' The same extension rule as the insert commands. For example, .tif gives
                        ' .tfw, so a file written here can be read back by WorldInsert.
                        Dim WldPth As String = ImgFil.Replace(FilExt, "") & FilExn.ToLower & "w"

                        ' Backup existing world file
                        If File.Exists(WldPth) Then
                            ' The backup takes the world file's base name with a .bak extension in
                            ' the same folder.
                            Dim BakPth As String = Path.GetDirectoryName(WldPth) & "\" & Path.GetFileNameWithoutExtension(WldPth) & ".bak"
                            If Not File.Exists(BakPth) Then
                                File.Copy(WldPth, BakPth)
                            End If
                        End If

                        ' Get coordinate system 
                        Dim OrnSys As CoordinateSystem3d = ImgRef.PixelToModelTransform.CoordinateSystem3d

                        ' Write new world file
                        Using OutStr As New StreamWriter(WldPth, False, Encoding.Default)

                            ' Write coordinate components to disk
                            OutStr.WriteLine(OrnSys.Xaxis.X.ToString("f16"))
                            OutStr.WriteLine(OrnSys.Xaxis.Y.ToString("f16"))
                            OutStr.WriteLine(OrnSys.Yaxis.X.ToString("f16"))
                            OutStr.WriteLine(OrnSys.Yaxis.Y.ToString("f16"))
                            ' The origin components are written last, matching the fifth and sixth
                            ' values of a world file.
                            OutStr.WriteLine(OrnSys.Origin.X.ToString("f16"))
                            OutStr.WriteLine(OrnSys.Origin.Y.ToString("f16"))

                            ' Close the world file
                            OutStr.Close()

                        End Using

                        ' Bump count
                        RasCnt += 1

                    Next ' ImgOid

                End Using ' ActTra

                ' Finish
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Total of (" & RasCnt.ToString & ") world files created.", True)

            End If ' SelRes.Status = PromptStatus.OK
        Else   ' HasImages
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Current Drawing Contains No Images !!!", True)
        End If

    End Sub

    ''' <summary>
    ''' Shows a chosen image's file in a Windows application. If a running process has a main window
    ''' title starting with the file name, that window is activated. Otherwise the file is opened
    ''' through GenSystem.FileLaunch, and a missing file gets a message box.
    ''' </summary>
    Public Sub WindowsView()

        ' Set Dynamic Help
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' Get selected RasterImage
        Dim ImgOid As ObjectId = GetOrSelectImage()
        If Not ImgOid.IsValid Then Exit Sub

        ' Avoid errors with begin/end
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction

            ' Get image file name
            Dim ImgFil As String = CType(CType(ImgOid.GetObject(OpenMode.ForRead), RasterImage).ImageDefId.GetObject(OpenMode.ForRead), RasterImageDef).ActiveFileName

            ' Check if file exists
            If File.Exists(ImgFil) Then

                ' Check for existing process
                Dim ProIdn As Integer = 0
                ' Every running process is checked in turn, and the first title match wins.
                ' Processes without a main window have an empty title and never match.
                For Each ActPro As Process In Process.GetProcesses
                    If ActPro.MainWindowTitle.StartsWith(Path.GetFileName(ImgFil)) Then
                        ProIdn = ActPro.Id
                        Exit For
                    End If
                Next

                ' Launch process
                If ProIdn > 0 Then
                    ' Activate 
                    AppActivate(ProIdn)
                Else
                    ' Start 
                    GenSystem.FileLaunch(ImgFil)
                End If
            Else
                ' The transaction is committed in every case, although it was only used to read
                ' the file name.
                MsgBox("Cannot Find Image", MsgBoxStyle.Exclamation, "RasterWorks")
            End If ' If File.Exists(ImgFil) Then
            ActTra.Commit()

        End Using ' db transaction
    End Sub

    ''' <summary>
    ''' Returns the angle in radians of the vector from BegPnt to EndPnt, measured in the world XY
    ''' plane from the X axis in the range 0 to 2π. For example, (0,0) to (0,1) gives π/2.
    ''' </summary>
    Private Function AngleFromX(ByVal BegPnt As Point3d, ByVal EndPnt As Point3d) As Double
        Dim PlnOrg As New Point3d(0, 0, 0)
        Dim PlnVec As New Vector3d(0, 0, 1)
        Dim ActPln As New Plane(PlnOrg, PlnVec)
        Dim ActVec As Vector3d = EndPnt - BegPnt
        ' AngleOnPlane projects the vector onto the plane, so any Z difference between the points
        ' is ignored.
        Return ActVec.AngleOnPlane(ActPln)
    End Function

    ''' <summary>
    ''' Looks up the program registered to edit files with the given extension. The extension's
    ''' default value under HKEY_CLASSES_ROOT names a file type, and that type's shell\edit\command
    ''' default value holds the command line. The program path is cut out of it, and the result is
    ''' "" whenever any step fails.
    ''' </summary>
    Private Function ApplicationForExtension(ByVal ChkExt As String) As String

        ApplicationForExtension = ""
        Try
            ' The extension arrives without its dot, for example PNG, and the dot is added back
            ' for the registry key name.
            Dim Extnsn As String = "." & ChkExt
            Dim ClsRoo As RegistryKey = Registry.ClassesRoot
            Dim ExtKey As RegistryKey = ClsRoo.OpenSubKey(Extnsn)
            ' GetValue(Nothing) reads the key's default value. If the key or the value is absent,
            ' the resulting null reference is caught below and the result stays "".
            Dim ImgKey As String = ExtKey.GetValue(Nothing).ToString   ' The null value specifies getting default value
            ExtKey.Close()

            Dim EdtApp As RegistryKey = ClsRoo.OpenSubKey(ImgKey & "\shell\edit\command")
            Dim EdtVal As String = EdtApp.GetValue(Nothing).ToString   ' The null value specifies getting default value
            EdtApp.Close()

            ' For example, "app.exe" "%1" becomes "app.exe"|"%1", then app.exe|%1 once the quotes
            ' are removed, and app.exe after the cut at the bar.
            EdtVal = EdtVal.Replace("""" & " " & """", """|""")
            EdtVal = EdtVal.Replace("""", "")
            ' A command line without a quote-space-quote pair has no bar, so IndexOf returns -1
            ' and Substring throws. The catch then leaves the result as "".
            EdtVal = EdtVal.Substring(0, EdtVal.IndexOf("|"))
            ApplicationForExtension = EdtVal.Trim()

        Catch
            ' An error occurred
        End Try

    End Function

    ''' <summary>
    ''' Comparison for sorting tiles: top rows first, then left to right within a row. Y values
    ''' within 0.5 of each other count as the same row, whatever fuzz value the user entered. For
    ''' example, A at (0,10), B at (5,10.3) and C at (0,2) sort as A, B, C.
    ''' </summary>
    Private Function CompImgInd(ByVal ImgOne As ImgIndType, ByVal ImgTwo As ImgIndType) As Integer
        ' Both coordinates within 0.5 of each other count as the same position.
        If GenDouble.FuzzEqual(ImgOne.InsPnt.Y, ImgTwo.InsPnt.Y, 0.5) AndAlso GenDouble.FuzzEqual(ImgOne.InsPnt.X, ImgTwo.InsPnt.X, 0.5) Then
            Return 0
        ElseIf Not GenDouble.FuzzEqual(ImgOne.InsPnt.Y, ImgTwo.InsPnt.Y, 0.5) AndAlso ImgOne.InsPnt.Y > ImgTwo.InsPnt.Y Then
            ' A clearly higher tile (larger Y) sorts before a lower one.
            Return -1
        ElseIf GenDouble.FuzzEqual(ImgOne.InsPnt.Y, ImgTwo.InsPnt.Y, 0.5) AndAlso ImgOne.InsPnt.X < ImgTwo.InsPnt.X Then
            ' In the same row, the tile further left sorts first.
            Return -1
        Else
            ' Every remaining case sorts the first tile after the second.
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Builds a new file name in the same folder: the base name, a dot, a fresh
    ''' GenDateTime.DateTimeKey, and the original extension. For example, map.png becomes
    ''' map.&lt;key&gt;.png.
    ''' </summary>
    Public Function NewImageName(ByVal OrgFil As String) As String

        ' Get properties for interim file name
        Dim DirStr As String = Path.GetDirectoryName(OrgFil)
        Dim SrsNam As String = Path.GetFileNameWithoutExtension(OrgFil)
        ' A trailing dot-separated part that is numeric and 16 characters long is treated as an
        ' earlier suffix and removed, so repeated processing does not pile up suffixes.
        If SrsNam.Contains(".") Then
            Dim StrVal As String = SrsNam.Substring(SrsNam.LastIndexOf(".") + 1)
            ' A last part that is not numeric, or not 16 characters long, is kept as part of the
            ' base name. For example, the .v2 in map.v2 survives.
            If IsNumeric(StrVal) AndAlso StrVal.Length = 16 Then
                SrsNam = SrsNam.Replace("." & StrVal, "")
            End If
        End If
        Dim FilEnd As String = Path.GetExtension(OrgFil)

        ' The folder and name are joined with a backslash, and the original extension, with its
        ' dot, ends the name.
        Return DirStr & "\" & SrsNam & "." & GenDateTime.DateTimeKey(Nothing) & FilEnd
    End Function

    ''' <summary>
    ''' Picks the image a single-image command works on. The whole drawing is searched for IMAGE
    ''' entities. With exactly one, it is chosen automatically and the choice is announced. With
    ''' several, the user picks one. With none, a message box appears. The result is ObjectId.Null
    ''' when nothing is chosen, and callers check IsValid before going on.
    ''' </summary>
    Private Function GetOrSelectImage() As ObjectId

        ' Initialize return id 
        Dim ImgOid As ObjectId = ObjectId.Null

        ' Make sure drawing contains some images
        Dim TypVal As New List(Of TypedValue)
        TypVal.Add(New TypedValue(DxfCode.Start, "IMAGE"))
        Dim Filtr As New SelectionFilter(TypVal.ToArray)
        ' SelectAll searches the whole drawing without prompting, only to count the images
        ' present.
        Dim SSpRes As PromptSelectionResult = SupExtEditor.ActEdt().SelectAll(Filtr)

        If SSpRes.Status = PromptStatus.OK Then

            ' Get object list that is an image
            Dim ImgOids As New List(Of ObjectId)(SSpRes.Value.GetObjectIds)

            ' A single image is chosen without a prompt.
            If ImgOids.Count = 1 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Drawing Contains Only One Image, Selection Automatic.", True)
                ImgOid = ImgOids(0)
            Else

                ' Get image selection
                Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Image: ")
                EntOpt.SetRejectMessage(vbLf + "DS> Selection Error !")
                EntOpt.AddAllowedClass(GetType(RasterImage), True)
                Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(EntOpt)
                ' Returning Nothing from a function of type ObjectId gives the default value, the
                ' null id, so a cancelled pick reads as not valid.
                If EntRes.Status <> PromptStatus.OK Then Return Nothing
                ImgOid = EntRes.ObjectId
            End If
        Else
            ' Drawings without images get a message box here instead of an echoed line, and the
            ' null id is returned.
            MsgBox("Current Drawing Contains No Images", MsgBoxStyle.Information, "RasterWorks")
        End If

        ' Return ID
        Return ImgOid
    End Function

    ''' <summary>
    ''' Returns the point at distance HorDis from BasPnt in direction UseAng, given in radians,
    ''' within the XY plane, keeping BasPnt's Z. For example, (1,1) with π/2 and 2 gives (1,3).
    ''' </summary>
    Private Function PolarPoint(ByVal BasPnt As Point3d, ByVal UseAng As Double, ByVal HorDis As Double) As Point3d
        Dim OfsHor As Double = HorDis * Math.Cos(UseAng)
        Dim OfsVer As Double = HorDis * Math.Sin(UseAng)
        ' Only X and Y change, so the result stays at the base point's elevation.
        Return _
            New Point3d(BasPnt.X + OfsHor, BasPnt.Y + OfsVer, BasPnt.Z)
    End Function

    ''' <summary>
    ''' Records an image file name against an image definition in AppSupport.AppImgDic. The first
    ''' call for a definition creates its entry with the drawing's signature and a one-item file
    ''' list. Later calls add the name to that entry's list through GenStrings.CheckAdd.
    ''' </summary>
    Public Sub PostImageUpdate(ByVal DefOid As ObjectId, ByVal NewFil As String)

        ' Add image file to dictionary
        Dim ImgEnt As New AppSupport.ImgDicType

        ' If key is not yet in the dictionary, add it 
        If Not AppSupport.AppImgDic.ContainsKey(DefOid) Then
            ' The drawing signature from SupExtEditor.DwgGuid is stored only when the entry is
            ' first created.
            ImgEnt.DwgSig = SupExtEditor.DwgGuid(SupExtEditor.ActEdt())
            ImgEnt.FilLst = New List(Of String)(New String() {NewFil})
            AppSupport.AppImgDic.Add(DefOid, ImgEnt)
        Else    ' Add filename to existing entry
            ImgEnt = AppSupport.AppImgDic(DefOid)
            GenStrings.CheckAdd(ImgEnt.FilLst, NewFil)
            ' The entry is read, changed and stored back, which keeps the dictionary current
            ' whether ImgDicType is a structure or a class.
            AppSupport.AppImgDic(DefOid) = ImgEnt
        End If
    End Sub

    ''' <summary>
    ''' Handles keyword input during DrawObjects' selection prompt. It throws an AutoCAD exception
    ''' with ErrorStatus.OK and the typed text as its message, which ends GetSelection and carries
    ''' the keyword to the catch block in DrawObjects.
    ''' </summary>
    Private Sub PromptKeywordInput(ByVal sender As Object, ByVal e As SelectionTextInputEventArgs)
        ' Throw the current input right back at the command line.
        Throw New Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.OK, e.Input)
    End Sub

    ''' <summary>
    ''' Reads a world file into a list with one entry per line. When the text contains CR LF it is
    ''' split on CR, which leaves each following entry starting with LF. Otherwise it is split on
    ''' LF. Text with no line break at all gives an empty list.
    ''' </summary>
    Private Function ReadWorldFile(ByVal FilNam As String) As List(Of String)
        ReadWorldFile = New List(Of String)
        Dim StrInp As String = File.ReadAllText(FilNam)
        ' InStr returns 0 when the text is absent, so a nonzero result means at least one CR LF
        ' pair was found.
        If InStr(StrInp, vbCrLf) <> 0 Then
            ReadWorldFile.AddRange(StrInp.Split(CChar(vbCr)))
        ElseIf InStr(StrInp, vbLf) <> 0 Then
            ' Files that use only LF line endings are split on LF, so their entries carry no
            ' line-break characters.
            ReadWorldFile.AddRange(StrInp.Split(CChar(vbLf)))
        End If
    End Function

End Module
