' Draws drawing entities onto an editable copy of a raster image's bitmap, then writes the result
' to a new image file and points the image definition at it. The constructor loads the bitmap and
' sets up the drawing surface. DrawObjects, DrawObject, DrawVectors and EraseArea convert world
' points to pixels with PixelCoord/PixelCoords, using the referenced image, and paint with the
' shared pen and colour. The _ValImg flag is set only when loading succeeds, and it gates drawing
' and saving. The intended order is construct, draw, Save, Dispose, with an open transaction
' because entities are opened through GetObject.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Public Class ImgEditorObj : Implements IDisposable
    Private _ImgRef As RasterImage
    Private _ImgDef As RasterImageDef
    ''' <summary>
    ''' Pixels per drawing unit in height: the image's pixel height divided by its height in drawing
    ''' units. For example, 1000 pixels over 50 units gives 20, so text 2.5 units high gets a font
    ''' size of 50.
    ''' </summary>
    Private _HgtFac As Double
    Private _WidFac As Double
    ''' <summary>
    ''' Starts as a 1x1 bitmap so that Dispose has an object to release even when the constructor
    ''' skips loading.
    ''' </summary>
    Private _WrkBmp As New Bitmap(1, 1)
    Private _GraSys As Graphics
    Private _GraPen As Pen
    Private _Disposed As Boolean = False
    Private _PenCol As Color
    Private _PenWid As Single = 1.0F
    ''' <summary>
    ''' Upper case, because the constructor upper-cases the source path before taking its extension.
    ''' </summary>
    Private ValFilTyp As New List(Of String)({".BMP", ".GIF", ".JPG", ".PNG", ".TIF"})
    Private _ValImg As Boolean = False
    ''' <summary>
    ''' Each entity sets the pen first. Width comes from its lineweight. Colour depends on the mode:
    ''' "B" is black, "W" is white, and "O" is the entity's own colour. Any other code keeps the
    ''' colour left by the previous entity.
    ''' </summary>
    Public Sub DrawObjects(OidLst As List(Of ObjectId), DrwCol As String)
        If _ValImg Then
            For Each DrwOid As ObjectId In OidLst
                Dim DrwObj As Entity = DrwOid.GetObject(OpenMode.ForRead)
                ' For example, LineWeight050 gives 3 pixels, and mode "W" makes that 4.
                _PenWid = WeightToPixel(DrwObj.LineWeight)
                Select Case DrwCol
                    Case "B"
                        _PenCol = Color.Black
                    Case "W"
                        _PenCol = Color.White
                        _PenWid += 1.0
                    Case "O"
                        _PenCol = TrueColor(DrwObj)
                        ' Pure white in the entity's own colour is drawn as black.
                        If _PenCol.R = 255 AndAlso _PenCol.G = 255 AndAlso _PenCol.B = 255 Then _PenCol = Color.Black
                End Select
                _GraPen = New Pen(_PenCol, _PenWid)
                ' Matching is by exact runtime class name, so a derived class falls through to
                ' Case Else.
                Select Case DrwObj.GetType.Name
                    Case "BlockReference"
                        ' Block references are expanded into their component entities. Each piece
                        ' is drawn, and all pieces are disposed afterwards.
                        Dim BlkObjs As List(Of Entity) = ExplodedObjects(DrwObj, False)
                        For Each BlkObj As DBObject In BlkObjs
                            DrawObject(BlkObj)
                        Next
                        For Each BlkObj As Entity In BlkObjs
                            BlkObj.Dispose()
                        Next
                    Case "Arc", "Circle", "Line", "RasterImage", "Solid", "DBText", "Spline"
                        DrawObject(DrwObj)
                    Case "Ellipse", "Face", "Polyline"
                        ' These types are reduced by SupExtEntity.Points to a list of world
                        ' points, which is then joined as line segments.
                        Dim VecPnts As List(Of Point3d) = SupExtEntity.Points(DrwObj, New PointParms(-1))
                        DrawVectors(VecPnts)
                    Case Else
                        ' Any other type is exploded, and its pieces are drawn one by one. A
                        ' failure skips the entity and is only echoed when a debugger is attached.
                        Try
                            Dim ObjColl As New DBObjectCollection()
                            DrwObj.Explode(ObjColl)
                            If ObjColl.Count > 0 Then
                                For Each BlkObj As DBObject In ObjColl
                                    DrawObject(BlkObj)
                                Next
                                For Each BlkObj As DBObject In ObjColl
                                    BlkObj.Dispose()
                                Next
                            End If
                        Catch ex As Exception
                            If Debugger.IsAttached Then EchoString(ActEdt, "DS> Object Type: " & DrwObj.GetType.Name, True)
                        End Try
                End Select
            Next
        End If
    End Sub
    ''' <summary>
    ''' Lines and polylines collect VecPnts, which are joined after the Select. Solids collect
    ''' AreaPnts, which are filled. All other handled types paint directly. The Using blocks dispose
    ''' the object passed in, so callers must not use it afterwards.
    ''' </summary>
    Public Sub DrawObject(DrwObj As DBObject)
        Dim VecPnts As New List(Of Point)
        Dim AreaPnts As New List(Of Point)
        Select Case DrwObj.GetType.Name
            Case "Arc"
                ' The arc's bounding rectangle is that of its full circle, taken from a temporary
                ' Circle with the same centre and radius.
                Using TempCir As New Circle
                    Using DrwArc As Arc = DrwObj
                        TempCir.Center = DrwArc.Center
                        TempCir.Radius = DrwArc.Radius
                        Dim CirPnts2D As List(Of Point3d) = Points2D(TempCir.GeometricExtents, False)
                        Dim CirPixs As List(Of Point) = PixelCoords(_ImgRef, CirPnts2D)
                        ' Of the projected extent points, 0 to 1 in Y gives the height and 1 to 2
                        ' in X gives the width. Point 1 is used as the rectangle's origin.
                        Dim Erady As Integer = Math.Abs(CirPixs.Item(1).Y - CirPixs.Item(0).Y)
                        Dim Eradx As Integer = Math.Abs(CirPixs.Item(2).X - CirPixs.Item(1).X)
                        Dim RecBnd As New Rectangle(CirPixs.Item(1).X, CirPixs.Item(1).Y, Eradx, Erady)
                        ' Start angle is the end angle after Math2Azimuth, plus 270 and wrapped
                        ' once. For example, 120 becomes 390 and then 30. The sweep is the arc's
                        ' total angle in degrees.
                        Dim StrAngD As Single = Math2Azimuth(DrwArc.EndAngle) + 270
                        StrAngD = CSng(IIf(StrAngD > 360.0, StrAngD - 360.0, StrAngD))
                        Dim SwpAngD As Single = Rad2Deg(DrwArc.TotalAngle)
                        _GraSys.DrawArc(_GraPen, RecBnd, StrAngD, SwpAngD)
                    End Using
                End Using
            Case "Circle"
                Using DrwCir As Circle = DrwObj
                    Dim CirPnts2D As List(Of Point3d) = Points2D(DrwCir.GeometricExtents, False)
                    Dim CirPixs As List(Of Point) = PixelCoords(_ImgRef, CirPnts2D)
                    Dim Erady As Integer = Math.Abs(CirPixs.Item(1).Y - CirPixs.Item(0).Y)
                    Dim Eradx As Integer = Math.Abs(CirPixs.Item(2).X - CirPixs.Item(1).X)
                    Dim RecBnd As New Rectangle(CirPixs.Item(1).X, CirPixs.Item(1).Y, Eradx, Erady)
                    _GraSys.DrawEllipse(_GraPen, RecBnd)
                End Using
            Case "Line"
                Using DrwLin As Line = DrwObj
                    VecPnts.Add(PixelCoord(_ImgRef, DrwLin.StartPoint))
                    VecPnts.Add(PixelCoord(_ImgRef, DrwLin.EndPoint))
                End Using
            Case "Polyline"
                Using DrwPly As Polyline = DrwObj
                    For Indx As Integer = 0 To DrwPly.NumberOfVertices - 1
                        VecPnts.Add(PixelCoord(_ImgRef, DrwPly.GetPoint3dAt(Indx)))
                    Next
                    ' A closed polyline repeats its first pixel so the last segment returns to the
                    ' start. Only vertices are joined, so bulged segments are drawn as straight
                    ' chords.
                    If DrwPly.Closed Then VecPnts.Add(VecPnts(0))
                End Using
            Case "RasterImage"
                Using DrwImg As RasterImage = DrwObj
                    ' The image is rendered by selecting it and exporting the selection to a
                    ' temporary BMP. Export receives the path without its extension and appends
                    ' its own. The selection is cleared afterwards.
                    Dim BmpPth As String = IO.Path.GetTempPath & "TEMPFILE.BMP"
                    Dim ImgOids(0) As ObjectId
                    ImgOids(0) = DrwImg.ObjectId
                    ActEdt().SetImpliedSelection(ImgOids)
                    Dim mySelSet = Application.AcadApplication.ActiveDocument.ActiveSelectionSet
                    Application.AcadApplication.ActiveDocument.Export(BmpPth.Replace(".BMP", ""), "BMP", mySelSet)
                    mySelSet.Delete()
                    mySelSet = Nothing
                    ActEdt().SetImpliedSelection(New ObjectId() {})
                    If IO.File.Exists(BmpPth) Then
                        ' Placement treats the exported bitmap as covering the current view
                        ' window. That window's corners 1 and 3 become the destination's top-left
                        ' and bottom-right pixels.
                        Dim TmpLst As List(Of Point3d) = CurrWindow(ActEdt)
                        Dim TLfPnt As Point = PixelCoord(_ImgRef, TmpLst.Item(1))
                        Dim BRiPnt As Point = PixelCoord(_ImgRef, TmpLst.Item(3))
                        Dim RmtBmp As Bitmap = Drawing.Image.FromFile(BmpPth)
                        ' Pixels in the editor's background colour become transparent, so only the
                        ' image content covers the working bitmap.
                        RmtBmp.MakeTransparent(BackColor(ActEdt))
                        Dim RmtWid As Integer = BRiPnt.X - TLfPnt.X
                        Dim RmtHgt As Integer = BRiPnt.Y - TLfPnt.Y
                        Dim SrcRec As New Rectangle(0, 0, RmtBmp.Width, RmtBmp.Height)
                        Dim DstRec As New Rectangle(TLfPnt.X, TLfPnt.Y, RmtWid, RmtHgt)
                        _GraSys.InterpolationMode = InterpolationMode.HighQualityBicubic
                        _GraSys.CompositingQuality = CompositingQuality.HighQuality
                        _GraSys.DrawImage(RmtBmp, DstRec, SrcRec, GraphicsUnit.Pixel)
                    End If
                End Using
            Case "Solid"
                Dim DrwSld As Solid = DrwObj
                ' A solid's stored corners trace its outline in the order 0, 1, 3, 2. Filling them
                ' in stored order would produce a crossed bow-tie.
                AreaPnts.Add(PixelCoord(_ImgRef, DrwSld.GetPointAt(0)))
                AreaPnts.Add(PixelCoord(_ImgRef, DrwSld.GetPointAt(1)))
                AreaPnts.Add(PixelCoord(_ImgRef, DrwSld.GetPointAt(3)))
                AreaPnts.Add(PixelCoord(_ImgRef, DrwSld.GetPointAt(2)))
            Case "Spline"
                Using DrwSpl As Spline = DrwObj
                    ' Only splines with fit data are drawn, as a cardinal curve through the fit
                    ' points. Splines defined solely by control points produce nothing.
                    If DrwSpl.HasFitData Then
                        Dim SplPnts As New List(Of Point)
                        For Indx As Integer = 0 To DrwSpl.NumFitPoints - 1
                            SplPnts.Add(PixelCoord(_ImgRef, DrwSpl.GetFitPointAt(Indx)))
                        Next
                        If Not DrwSpl.Closed Then
                            _GraSys.DrawCurve(_GraPen, SplPnts.ToArray)
                        Else
                            _GraSys.DrawClosedCurve(_GraPen, SplPnts.ToArray)
                        End If
                    End If
                End Using
            Case "DBText"
                Using myText As DBText = DrwObj
                    ' Point 1 of the text boundary is the drawing anchor. The direction from point
                    ' 1 to point 2 gives the text angle.
                    Dim TxtBnds As List(Of Point3d) = Boundary(myText)
                    Dim BasPnt As Point = PixelCoords(_ImgRef, TxtBnds).Item(1)
                    Dim ActHgt As Single = myText.Height * _HgtFac
                    Using TsrDrw As TextStyleTableRecord = myText.TextStyleId.GetObject(OpenMode.ForRead)
                        Dim TxtFdb As String = TsrDrw.Font.TypeFace
                        ' Falls back to "MS Sans Serif" when GenStrings.IsValid rejects the
                        ' style's typeface.
                        TxtFdb = CStr(IIf(GenStrings.IsValid(TxtFdb), TxtFdb, "MS Sans Serif"))
                        Dim TxtFst As FontStyle = FontStyle.Regular
                        If TsrDrw.Font.Bold = True And TsrDrw.Font.Italic = False Then
                            TxtFst = FontStyle.Bold
                        ElseIf TsrDrw.Font.Bold = False And TsrDrw.Font.Italic = True Then
                            TxtFst = FontStyle.Italic
                        ElseIf TsrDrw.Font.Bold = True And TsrDrw.Font.Italic = True Then
                            TxtFst = FontStyle.Bold Or FontStyle.Italic
                        End If
                        Dim DrwFnt As New System.Drawing.Font(TxtFdb, ActHgt, TxtFst)
                        ' The anchor is shifted 7 pixels left and up before drawing.
                        BasPnt = New Point(BasPnt.X - 7, BasPnt.Y - 7)
                        Dim TxtAng As Double = Azimuth(TxtBnds(1), TxtBnds(2))
                        ' Any angle other than 90 rotates the drawing surface about the anchor by
                        ' the angle plus 270, for example 45 becomes 315. The text is drawn at the
                        ' new origin, and the transform is then reset so later drawing is
                        ' unaffected.
                        If Not FuzzEqual(TxtAng, 90, 0.00000001) Then
                            Dim RotAng As Double = TxtAng + 270
                            _GraSys.TranslateTransform(GenInteger.ToSingle(BasPnt.X), GenInteger.ToSingle(BasPnt.Y))
                            _GraSys.RotateTransform(GenDouble.ToSingle(RotAng))
                            _GraSys.DrawString(myText.TextString, DrwFnt, New SolidBrush(_PenCol), New PointF())
                            _GraSys.ResetTransform()
                        Else
                            _GraSys.DrawString(myText.TextString, DrwFnt, New SolidBrush(_PenCol), BasPnt)
                        End If
                    End Using
                End Using
        End Select
        ' Consecutive pixels are joined pairwise, so n points give n-1 segments. A single point
        ' draws nothing.
        If VecPnts.Count > 0 Then
            For Indx = 0 To VecPnts.Count - 2
                _GraSys.DrawLine(_GraPen, VecPnts.Item(Indx + 0), VecPnts.Item(Indx + 1))
            Next
        ElseIf AreaPnts.Count > 0 Then
            _GraSys.FillPolygon(New SolidBrush(_PenCol), AreaPnts.ToArray)
        End If
    End Sub
    ''' <summary>
    ''' Uses whatever pen is current, whether set by DrawObjects or by the pen properties.
    ''' </summary>
    Public Sub DrawVectors(PntLst As List(Of Point3d))
        If _ValImg Then
            Dim VecPnts As New List(Of Point)(PntLst.Count)
            For Each PntEnt As Point3d In PntLst
                VecPnts.Add(PixelCoord(_ImgRef, PntEnt))
            Next
            For Indx = 0 To VecPnts.Count - 2
                _GraSys.DrawLine(_GraPen, VecPnts.Item(Indx + 0), VecPnts.Item(Indx + 1))
            Next
        End If
    End Sub
    Public Sub EraseArea(PntLst As List(Of Point3d))
        If _ValImg Then
            Dim AreaPnts As New List(Of Point)(PntLst.Count)
            For Each PntEnt As Point3d In PntLst
                AreaPnts.Add(PixelCoord(_ImgRef, PntEnt))
            Next
            ' Fills the polygon in white. FillPolygon closes the outline itself, so the last point
            ' need not repeat the first.
            _GraSys.FillPolygon(Brushes.White, AreaPnts.ToArray)
        End If
    End Sub
    ReadOnly Property IsValid() As Boolean
        Get
            Return _ValImg
        End Get
    End Property
    Public Sub New(RefOid As ObjectId)
        _ImgRef = RefOid.GetObject(OpenMode.ForRead)
        _ImgDef = _ImgRef.ImageDefId.GetObject(OpenMode.ForRead)
        ' Only listed extensions are loaded. For any other extension _ValImg stays False, _GraSys
        ' and _GraPen stay Nothing, and every drawing or saving call does nothing.
        If ValFilTyp.Contains(IO.Path.GetExtension(_ImgDef.SourceFileName.ToUpper())) Then
            Dim SrcBmp As Bitmap = Drawing.Image.FromFile(_ImgDef.SourceFileName)
            ' Copying into a new Bitmap gives a non-indexed pixel format that Graphics.FromImage
            ' can draw on. Disposing the source afterwards releases the file that FromFile keeps
            ' locked.
            _WrkBmp = New Bitmap(SrcBmp)
            _GraSys = Graphics.FromImage(_WrkBmp)
            _GraSys.SmoothingMode = SmoothingMode.AntiAlias
            _GraSys.TextRenderingHint = TextRenderingHint.AntiAlias
            _PenCol = Color.Black
            _GraPen = New Pen(_PenCol, _PenWid)
            SrcBmp.Dispose()
            _HgtFac = _ImgDef.Size.Y / _ImgRef.Height
            _WidFac = _ImgDef.Size.X / _ImgRef.Width
            _ValImg = True
        End If
    End Sub
    Public Property PenColor As Color
        Get
            Return _PenCol
        End Get
        Set(value As Color)
            _PenCol = value
            ' Both pen properties rebuild the pen, because a Pen's colour and width are fixed at
            ' creation. DrawObjects overrides both for each entity.
            _GraPen = New Pen(_PenCol, _PenWid)
        End Set
    End Property
    Public Property PenWidth As Single
        Get
            Return _PenWid
        End Get
        Set(value As Single)
            _PenWid = value
            _GraPen = New Pen(_PenCol, _PenWid)
        End Set
    End Property
    Public Sub Save()

        ' When the bitmap is valid, an update is posted for the current file first. A new file
        ' name is then derived, posted in turn, and the bitmap is written there. Finally the
        ' definition is pointed at the new file.
        If _ValImg Then
            PostImageUpdate(_ImgDef.ObjectId, _ImgDef.ActiveFileName)
            Dim ModFul As String = NewImageName(_ImgDef.ActiveFileName)
            PostImageUpdate(_ImgDef.ObjectId, ModFul)
            SaveByStream(_WrkBmp, ModFul)
            ExtRasterDef.SetBitmap(_ImgDef, ModFul)
        End If
    End Sub
    ''' <summary>
    ''' Disposes everything the constructor created or opened. The flag makes repeated calls do
    ''' nothing, and the null-conditional calls cover an image that never loaded.
    ''' </summary>
    Protected Overridable Sub Dispose(Disposing As Boolean)
        If Not _Disposed Then
            If Disposing Then
                _GraPen?.Dispose()
                _GraSys?.Dispose()
                _WrkBmp.Dispose()
                _ImgRef.Dispose()
                _ImgDef.Dispose()
            End If
        End If
        _Disposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Maps a lineweight in hundredths of a millimetre to a whole-pixel pen width. For example,
    ''' LineWeight140 gives 9. Any value not listed, such as ByLayer, ByBlock or Default, gives 1.
    ''' </summary>
    Private Function WeightToPixel(ChkWgt As LineWeight) As Single
        Dim RetVal As Single = 1.0F
        Select Case ChkWgt
            Case LineWeight.LineWeight000 : RetVal = 1.0F
            Case LineWeight.LineWeight005 : RetVal = 1.0F
            Case LineWeight.LineWeight009 : RetVal = 1.0F
            Case LineWeight.LineWeight013 : RetVal = 1.0F
            Case LineWeight.LineWeight015 : RetVal = 1.0F
            Case LineWeight.LineWeight018 : RetVal = 1.0F
            Case LineWeight.LineWeight020 : RetVal = 1.0F
            Case LineWeight.LineWeight025 : RetVal = 2.0F
            Case LineWeight.LineWeight030 : RetVal = 2.0F
            Case LineWeight.LineWeight035 : RetVal = 2.0F
            Case LineWeight.LineWeight040 : RetVal = 2.0F
            Case LineWeight.LineWeight050 : RetVal = 3.0F
            Case LineWeight.LineWeight053 : RetVal = 3.0F
            Case LineWeight.LineWeight060 : RetVal = 3.0F
            Case LineWeight.LineWeight070 : RetVal = 4.0F
            Case LineWeight.LineWeight080 : RetVal = 4.0F
            Case LineWeight.LineWeight090 : RetVal = 5.0F
            Case LineWeight.LineWeight100 : RetVal = 6.0F
            Case LineWeight.LineWeight106 : RetVal = 6.0F
            Case LineWeight.LineWeight120 : RetVal = 7.0F
            Case LineWeight.LineWeight140 : RetVal = 9.0F
            Case LineWeight.LineWeight158 : RetVal = 11.0F
            Case LineWeight.LineWeight200 : RetVal = 12.0F
            Case LineWeight.LineWeight211 : RetVal = 13.0F
        End Select
        Return RetVal
    End Function
End Class
