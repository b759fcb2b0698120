Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Reads and writes the image file a raster definition points to.
''' </summary>
Public Module ExtRasterDef

    ''' <summary>
    ''' A 32bpp copy of the definition's image file; the file is not left locked.
    ''' </summary>
    <Extension()> Public Function GetBitmap(ByVal ImgDef As RasterImageDef) As Bitmap
        Return GenImage.LoadByStream(ImgDef.ActiveFileName)
    End Function

    ''' <summary>
    ''' Writes the bitmap over the definition's image file, in the format of its extension, and
    ''' reloads the definition.
    ''' </summary>
    <Extension()> Public Sub SetBitmap(ByVal ImgDef As RasterImageDef, ByVal NewBmp As Bitmap)
        GenImage.SaveByStream(NewBmp, ImgDef.ActiveFileName)
        ImgDef.UpgradeOpen()
        ImgDef.Unload(True)
        ImgDef.Load()
    End Sub

    ''' <summary>
    ''' Points the definition at another image file and loads it, so every reference shows it.
    ''' </summary>
    <Extension()> Public Sub SetBitmap(ByVal ImgDef As RasterImageDef, ByVal NewFil As String)
        ImgDef.UpgradeOpen()
        ImgDef.SourceFileName = NewFil
        ImgDef.Load()
    End Sub

End Module
