Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Splits each selected image into a grid of tiles: every tile is written beside the image file as name-Row-Col with
''' the same extension and attached over its part of the image, and the image itself is erased. The last row and
''' column take the pixels left over.
''' </summary>
Public Class ImgSplit

    Public Sub New()
        InitializeComponent()
        ' The default grid is 2 columns by 2 rows.
        ColNum.Value = GenRegistry.RegGetValue("ToolPac", "ImgSplMul", "ColNum", 2)
        RowNum.Value = GenRegistry.RegGetValue("ToolPac", "ImgSplMul", "RowNum", 2)
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' The counts are stored before the selection, so they are kept even if the selection is
        ' cancelled.
        GenRegistry.RegPutValue("ToolPac", "ImgSplMul", "ColNum", CInt(ColNum.Value))
        GenRegistry.RegPutValue("ToolPac", "ImgSplMul", "RowNum", CInt(RowNum.Value))
        SupExtEditor.ActEdt().WriteMessage(vbLf & "DS> Select Images to Split ...")
        ' The DXF start "IMAGE" restricts the selection to raster images.
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "IMAGE")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim ColCnt As Integer = ColNum.Value, RowCnt As Integer = RowNum.Value, TilCnt As Integer = 0
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
            For Each ImgOid As ObjectId In SelRes.Value.GetObjectIds
                ' Opened for write because the image is erased once its tiles are attached.
                Dim ImgRef As RasterImage = ActTra.GetObject(ImgOid, OpenMode.ForWrite)
                Dim ImgDef As RasterImageDef = ActTra.GetObject(ImgRef.ImageDefId, OpenMode.ForRead)
                ' File name and orientation are taken here and used for every tile.
                Dim ImgFil As String = ImgDef.ActiveFileName, ImgOrn As CoordinateSystem3d = ImgRef.Orientation
                Using SrcBmp As Bitmap = ExtRasterDef.GetBitmap(ImgDef)
                    ' Integer division drops the remainder, which the last row and column take up.
                    ' For a width of 1001 and 3 columns, tiles are 333 wide and the last one spans
                    ' 666 to 1001, 335 pixels.
                    Dim TilWid As Integer = SrcBmp.Width \ ColCnt, TilHgt As Integer = SrcBmp.Height \ RowCnt
                    For RowIdx As Integer = 0 To RowCnt - 1
                        For ColIdx As Integer = 0 To ColCnt - 1
                            ' Pixel rows run down from the top, drawing Y runs up from the bottom.
                            Dim PixRec As Rectangle = Rectangle.FromLTRB(ColIdx * TilWid, RowIdx * TilHgt, _
                                If(ColIdx = ColCnt - 1, SrcBmp.Width, (ColIdx + 1) * TilWid), If(RowIdx = RowCnt - 1, SrcBmp.Height, (RowIdx + 1) * TilHgt))
                            ' Rows and columns are numbered from 1, so row 1, column 2 of
                            ' "Site.jpg" becomes "Site-1-2.jpg".
                            Dim TilFil As String = Path.Combine(Path.GetDirectoryName(ImgFil), Path.GetFileNameWithoutExtension(ImgFil) & "-" & (RowIdx + 1) & "-" & (ColIdx + 1) & Path.GetExtension(ImgFil))
                            ' The tile keeps the source's pixel format.
                            Using TilBmp As Bitmap = SrcBmp.Clone(PixRec, SrcBmp.PixelFormat)
                                GenImage.SaveByStream(TilBmp, TilFil)
                            End Using
                            Dim TilDef As RasterImageDef = SupExtDatabase.ImageLoad(SupExtDatabase.ActDbs(), TilFil, "")
                            ' The orientation axes span the whole image, so fractions of them
                            ' place the tile. PixRec.Bottom is counted from the top, so the tile's
                            ' base lies (Height - Bottom)/Height up the Y axis. For 600 pixels in
                            ' 2 rows, the top row ends at 300 and its tile starts halfway up.
                            Dim TilOrg As Point3d = ImgOrn.Origin + ImgOrn.Xaxis * (PixRec.Left / SrcBmp.Width) + ImgOrn.Yaxis * ((SrcBmp.Height - PixRec.Bottom) / SrcBmp.Height)
                            ' Each axis is scaled by the tile's share of the image, and the tile
                            ' takes the image's layer.
                            Dim TilRef As New RasterImage With {.ImageDefId = TilDef.ObjectId, .Layer = ImgRef.Layer, _
                                .Orientation = New CoordinateSystem3d(TilOrg, ImgOrn.Xaxis * (PixRec.Width / SrcBmp.Width), ImgOrn.Yaxis * (PixRec.Height / SrcBmp.Height))}
                            MdlSpc.AppendEntity(TilRef)
                            ActTra.AddNewlyCreatedDBObject(TilRef, True)
                            ' The definition is linked after the tile has been added to the
                            ' database.
                            TilRef.AssociateRasterDef(TilDef)
                            TilCnt += 1
                        Next
                    Next
                End Using
                ' Only the entity is erased; its image file stays.
                ImgRef.Erase()
            Next
            ActTra.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Total of (" & TilCnt & ") image tiles attached.", True)
        DialogResult = DialogResult.OK
    End Sub

End Class
