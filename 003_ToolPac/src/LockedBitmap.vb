Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' Fast pixel access to a bitmap: the pixels are copied out as 32bpp ARGB when created and written
''' back when disposed, so use it in a Using block.
''' </summary>
Public Class LockedBitmap : Implements IDisposable
    Private _WrkBmp As Bitmap
    Private _BmpDat As BitmapData
    Private _PixArr() As Integer
    Private _BmpWid As Integer

    Public Sub New(ByVal WrkBmp As Bitmap)
        _WrkBmp = WrkBmp : _BmpWid = WrkBmp.Width
        ' Stride is Width * 4 for 32bpp, so the array holds one Integer per pixel, row by row.
        ReDim _PixArr(_BmpWid * WrkBmp.Height - 1)
        _BmpDat = WrkBmp.LockBits(New Rectangle(0, 0, _BmpWid, WrkBmp.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        Marshal.Copy(_BmpDat.Scan0, _PixArr, 0, _PixArr.Length)
    End Sub

    Public Function GetPixel(ByVal ColNum As Integer, ByVal RowNum As Integer) As Color
        Return Color.FromArgb(_PixArr(RowNum * _BmpWid + ColNum))
    End Function

    Public Sub SetPixel(ByVal ColNum As Integer, ByVal RowNum As Integer, ByVal PixClr As Color)
        _PixArr(RowNum * _BmpWid + ColNum) = PixClr.ToArgb
    End Sub

    ''' <summary>Writes the pixels back and unlocks the bitmap.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _BmpDat IsNot Nothing Then
            Marshal.Copy(_PixArr, 0, _BmpDat.Scan0, _PixArr.Length)
            _WrkBmp.UnlockBits(_BmpDat)
            _BmpDat = Nothing
        End If
    End Sub
End Class
