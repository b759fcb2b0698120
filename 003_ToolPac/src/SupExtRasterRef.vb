Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Helpers for placed raster images: frame corners, and drawing points as pixels of the image
''' file (column, row from the top).
''' </summary>
Public Module SupExtRasterRef

    ''' <summary>
    ''' The frame corners: 0 lower left, 1 upper left, 2 upper right, 3 lower right.
    ''' </summary>
    <Extension()> Public Function Corners(ByVal ImgRef As RasterImage) As List(Of Point3d)
        Dim RasVer As Point3dCollection = ImgRef.GetVertices
        Return New List(Of Point3d)({RasVer(0), RasVer(1), RasVer(2), RasVer(3)})
    End Function

    ''' <summary>
    ''' The pixel under a drawing point: for example, on a 200 x 100 pixel image placed 20 x 10
    ''' units from (0,0), the point (5,2.5) is column 50, row 75. Points outside the image give
    ''' columns or rows outside it.
    ''' </summary>
    <Extension()> Public Function PixelCoord(ByVal ImgRef As RasterImage, ByVal DwgPnt As Point3d) As Point
        Dim PixPnt As Point3d = DwgPnt.TransformBy(ImgRef.PixelToModelTransform.Inverse)
        Return New Point(CInt(Math.Floor(PixPnt.X)), CInt(Math.Floor(PixPnt.Y)))
    End Function

    <Extension()> Public Function PixelCoords(ByVal ImgRef As RasterImage, ByVal DwgPnts As List(Of Point3d)) As List(Of Point)
        Return DwgPnts.Select(Function(DwgPnt) PixelCoord(ImgRef, DwgPnt)).ToList
    End Function

    ''' <summary>
    ''' The insertion point: the lower-left corner of the frame.
    ''' </summary>
    <Extension()> Public Function Position(ByVal ImgRef As RasterImage) As Point3d
        Return ImgRef.Orientation.Origin
    End Function

    ''' <summary>
    ''' Writes the part of the image file under a drawing window to a new image file, in the
    ''' format of its extension. An existing file is replaced only when OvrWrt is True; a window
    ''' that misses the image writes nothing.
    ''' </summary>
    <Extension()> Public Sub SaveRegion(ByVal ImgRef As RasterImage, ByVal WndExt As Extents3d, ByVal FilNam As String, ByVal OvrWrt As Boolean)
        If File.Exists(FilNam) AndAlso Not OvrWrt Then Exit Sub
        Dim MinPnt As Point3d = WndExt.MinPoint, MaxPnt As Point3d = WndExt.MaxPoint
        ' All four window corners are used, so a rotated image gets the pixels around the window.
        Dim PixLst As List(Of Point) = PixelCoords(ImgRef, New List(Of Point3d)({MinPnt, MaxPnt, _
            New Point3d(MinPnt.X, MaxPnt.Y, 0), New Point3d(MaxPnt.X, MinPnt.Y, 0)}))
        Using SrcBmp As Bitmap = ExtRasterDef.GetBitmap(ImgRef.ImageDefId.GetObject(OpenMode.ForRead))
            Dim PixRec As Rectangle = Rectangle.FromLTRB(PixLst.Min(Function(P) P.X), PixLst.Min(Function(P) P.Y), _
                PixLst.Max(Function(P) P.X) + 1, PixLst.Max(Function(P) P.Y) + 1)
            PixRec.Intersect(New Rectangle(0, 0, SrcBmp.Width, SrcBmp.Height))
            If PixRec.Width <= 0 OrElse PixRec.Height <= 0 Then Exit Sub
            Using RegBmp As Bitmap = SrcBmp.Clone(PixRec, PixelFormat.Format32bppArgb)
                GenImage.SaveByStream(RegBmp, FilNam)
            End Using
        End Using
    End Sub

End Module
