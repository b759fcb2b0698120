Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' Image filters that change a bitmap in place, and file helpers that load and save images
''' without keeping the file locked.
''' </summary>
Public Module GenImage

    ''' <summary>
    ''' Trims the border whose pixels all match the top-left pixel. The bitmap is replaced by the
    ''' cropped copy; an image of one colour is left as it is.
    ''' </summary>
    Public Sub AutoCrop(ByRef WrkBmp As Bitmap)
        Dim BmpWid As Integer = WrkBmp.Width, BmpHgt As Integer = WrkBmp.Height
        Dim MinCol As Integer = BmpWid, MinRow As Integer = BmpHgt, MaxCol As Integer = -1, MaxRow As Integer = -1
        Using WrkLck As New LockedBitmap(WrkBmp)
            Dim BakClr As Integer = WrkLck.GetPixel(0, 0).ToArgb
            For RowCnt As Integer = 0 To BmpHgt - 1
                For ColCnt As Integer = 0 To BmpWid - 1
                    If WrkLck.GetPixel(ColCnt, RowCnt).ToArgb <> BakClr Then
                        MinCol = Math.Min(MinCol, ColCnt) : MaxCol = Math.Max(MaxCol, ColCnt)
                        MinRow = Math.Min(MinRow, RowCnt) : MaxRow = Math.Max(MaxRow, RowCnt)
                    End If
                Next ColCnt
            Next RowCnt
        End Using
        If MaxCol < 0 Then Exit Sub
        Dim OldBmp As Bitmap = WrkBmp
        WrkBmp = OldBmp.Clone(New Rectangle(MinCol, MinRow, MaxCol - MinCol + 1, MaxRow - MinRow + 1), PixelFormat.Format32bppArgb)
        OldBmp.Dispose()
    End Sub

    ''' <summary>
    ''' Pixels whose brightness (0 to 1) reaches the threshold become white, the others black.
    ''' </summary>
    Public Sub BlackWhite(ByVal WrkBmp As Bitmap, ByVal ThrVal As Double)
        MapPixels(WrkBmp, Function(PixClr) If(Luminance(PixClr) / 255 >= ThrVal, Color.FromArgb(PixClr.A, 255, 255, 255), Color.FromArgb(PixClr.A, 0, 0, 0)))
    End Sub

    ''' <summary>
    ''' Sobel edge detection on the brightness: edges come out dark on a white ground.
    ''' </summary>
    Public Sub EdgeDetect(ByVal WrkBmp As Bitmap)
        Dim BmpWid As Integer = WrkBmp.Width, BmpHgt As Integer = WrkBmp.Height
        Dim LumArr(BmpWid - 1, BmpHgt - 1) As Double
        Using WrkLck As New LockedBitmap(WrkBmp)
            For RowCnt As Integer = 0 To BmpHgt - 1
                For ColCnt As Integer = 0 To BmpWid - 1
                    LumArr(ColCnt, RowCnt) = Luminance(WrkLck.GetPixel(ColCnt, RowCnt))
                Next ColCnt
            Next RowCnt
            ' Border pixels use their nearest neighbours inside the image.
            Dim LumAt = Function(ColNum As Integer, RowNum As Integer) LumArr(Math.Min(Math.Max(ColNum, 0), BmpWid - 1), Math.Min(Math.Max(RowNum, 0), BmpHgt - 1))
            For RowCnt As Integer = 0 To BmpHgt - 1
                For ColCnt As Integer = 0 To BmpWid - 1
                    Dim GrdHor As Double = LumAt(ColCnt + 1, RowCnt - 1) + 2 * LumAt(ColCnt + 1, RowCnt) + LumAt(ColCnt + 1, RowCnt + 1) - _
                        LumAt(ColCnt - 1, RowCnt - 1) - 2 * LumAt(ColCnt - 1, RowCnt) - LumAt(ColCnt - 1, RowCnt + 1)
                    Dim GrdVer As Double = LumAt(ColCnt - 1, RowCnt + 1) + 2 * LumAt(ColCnt, RowCnt + 1) + LumAt(ColCnt + 1, RowCnt + 1) - _
                        LumAt(ColCnt - 1, RowCnt - 1) - 2 * LumAt(ColCnt, RowCnt - 1) - LumAt(ColCnt + 1, RowCnt - 1)
                    Dim EdgVal As Integer = 255 - CInt(Math.Min(255, Math.Sqrt(GrdHor * GrdHor + GrdVer * GrdVer)))
                    WrkLck.SetPixel(ColCnt, RowCnt, Color.FromArgb(WrkLck.GetPixel(ColCnt, RowCnt).A, EdgVal, EdgVal, EdgVal))
                Next ColCnt
            Next RowCnt
        End Using
    End Sub

    ''' <summary>
    ''' The image format for a file extension, with or without its dot; unknown ones give PNG.
    ''' </summary>
    Public Function FormatByExt(ByVal FilExt As String) As ImageFormat
        Select Case FilExt.TrimStart("."c).ToUpper
            Case "BMP" : Return ImageFormat.Bmp
            Case "GIF" : Return ImageFormat.Gif
            Case "JPG", "JPEG" : Return ImageFormat.Jpeg
            Case "TIF", "TIFF" : Return ImageFormat.Tiff
            Case Else : Return ImageFormat.Png
        End Select
    End Function

    Public Sub GrayScale(ByVal WrkBmp As Bitmap)
        MapPixels(WrkBmp, Function(PixClr) Color.FromArgb(PixClr.A, CInt(Luminance(PixClr)), CInt(Luminance(PixClr)), CInt(Luminance(PixClr))))
    End Sub

    ''' <summary>
    ''' The image file extensions the filters can read and write, upper case without the dot.
    ''' </summary>
    Public Function ImageExtensions() As List(Of String)
        Return New List(Of String)({"BMP", "GIF", "JPG", "PNG", "TIF"})
    End Function

    ''' <summary>
    ''' File dialog filter for the image files in ImageExtensions.
    ''' </summary>
    Public Function ImageFilters() As String
        Return "All Supported Formats|*.bmp;*.gif;*.jpg;*.png;*.tif|Windows Bitmap (*.bmp)|*.bmp|CompuServe Gif (*.gif)|*.gif|" & _
            "Joint Photographic Experts Group (*.jpg)|*.jpg|Portable Network Graphics (*.png)|*.png|Tagged Image File (*.tif)|*.tif"
    End Function

    ''' <summary>
    ''' Loads a 32bpp copy of an image file through memory, so the file is not left locked and can
    ''' be overwritten at once.
    ''' </summary>
    Public Function LoadByStream(ByVal FilNam As String) As Bitmap
        Using MemStr As New MemoryStream(File.ReadAllBytes(FilNam)), SrcImg As Image = Image.FromStream(MemStr)
            Return New Bitmap(SrcImg)
        End Using
    End Function

    Public Sub Negative(ByVal WrkBmp As Bitmap)
        MapPixels(WrkBmp, Function(PixClr) Color.FromArgb(PixClr.A, 255 - PixClr.R, 255 - PixClr.G, 255 - PixClr.B))
    End Sub

    ''' <summary>
    ''' Saves through memory in the format of the file's extension, replacing any existing file.
    ''' </summary>
    Public Sub SaveByStream(ByVal WrkBmp As Bitmap, ByVal FilNam As String)
        Using MemStr As New MemoryStream
            WrkBmp.Save(MemStr, FormatByExt(Path.GetExtension(FilNam)))
            File.WriteAllBytes(FilNam, MemStr.ToArray)
        End Using
    End Sub

    Public Sub SepiaTone(ByVal WrkBmp As Bitmap)
        MapPixels(WrkBmp, Function(PixClr) Color.FromArgb(PixClr.A, _
            CInt(Math.Min(255, 0.393 * PixClr.R + 0.769 * PixClr.G + 0.189 * PixClr.B)), _
            CInt(Math.Min(255, 0.349 * PixClr.R + 0.686 * PixClr.G + 0.168 * PixClr.B)), _
            CInt(Math.Min(255, 0.272 * PixClr.R + 0.534 * PixClr.G + 0.131 * PixClr.B))))
    End Sub

    ''' <summary>
    ''' Makes every pixel of the lower-left pixel's colour (the background) fully transparent.
    ''' </summary>
    Public Sub Transparent(ByVal WrkBmp As Bitmap)
        Dim BakClr As Integer = WrkBmp.GetPixel(0, WrkBmp.Height - 1).ToArgb
        MapPixels(WrkBmp, Function(PixClr) If(PixClr.ToArgb = BakClr, Color.FromArgb(0, PixClr), PixClr))
    End Sub

    Private Function Luminance(ByVal PixClr As Color) As Double
        Return 0.299 * PixClr.R + 0.587 * PixClr.G + 0.114 * PixClr.B
    End Function

    Private Sub MapPixels(ByVal WrkBmp As Bitmap, ByVal PixFun As Func(Of Color, Color))
        Dim BmpWid As Integer = WrkBmp.Width, BmpHgt As Integer = WrkBmp.Height
        Using WrkLck As New LockedBitmap(WrkBmp)
            For RowCnt As Integer = 0 To BmpHgt - 1
                For ColCnt As Integer = 0 To BmpWid - 1
                    WrkLck.SetPixel(ColCnt, RowCnt, PixFun(WrkLck.GetPixel(ColCnt, RowCnt)))
                Next ColCnt
            Next RowCnt
        End Using
    End Sub

End Module
