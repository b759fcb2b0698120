Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' One vertex of a figure: its world point, the bulge of the segment that starts at it, and a
''' type tag (0 plain; callers use -1 to mark a cut between separate pieces).
''' </summary>
Public Class Vertex3d
    Public Point As Point3d
    Public Bulge As Double
    Public Type As Integer

    Public Sub New(ByVal VtxPnt As Point3d, Optional ByVal VtxBul As Double = 0, Optional ByVal VtxTyp As Integer = 0)
        Point = VtxPnt
        Bulge = VtxBul
        Type = VtxTyp
    End Sub
End Class
