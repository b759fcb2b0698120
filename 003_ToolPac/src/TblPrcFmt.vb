Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Members are numbered 0 to 3 in order; reordering them changes their values.
''' </summary>
Public Enum TblPrcFmt
    Clip
    File
    Word
    Excel
End Enum
