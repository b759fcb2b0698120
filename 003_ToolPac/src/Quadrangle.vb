Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>A four-cornered outline, such as the frame of a line of text.</summary>
Public Class Quadrangle

    Private ReadOnly _Corners As List(Of Point3d)

    ''' <summary>Takes the corners in order; a closing repeat of the first corner is dropped.</summary>
    Public Sub New(ByVal Corners As List(Of Point3d))
        _Corners = New List(Of Point3d)(Corners)
        If _Corners.Count > 1 AndAlso _Corners(0) = _Corners(_Corners.Count - 1) Then _Corners.RemoveAt(_Corners.Count - 1)
    End Sub

    ''' <summary>A copy with every side moved outward by Dist (inward when negative), corners mitred.</summary>
    Public Function Offset(ByVal Dist As Double) As Quadrangle
        Dim Cnt As Integer = _Corners.Count
        Dim Sgn As Double = If(_Corners.Clockwise, -1.0, 1.0)
        Dim NewPts As New List(Of Point3d)
        For i As Integer = 0 To Cnt - 1
            Dim N1 As Vector2d = OutNormal(_Corners((i + Cnt - 1) Mod Cnt), _Corners(i), Sgn)
            Dim N2 As Vector2d = OutNormal(_Corners(i), _Corners((i + 1) Mod Cnt), Sgn)
            Dim Fac As Double = Dist / (1 + N1.X * N2.X + N1.Y * N2.Y)
            NewPts.Add(New Point3d(_Corners(i).X + (N1.X + N2.X) * Fac, _Corners(i).Y + (N1.Y + N2.Y) * Fac, _Corners(i).Z))
        Next
        Return New Quadrangle(NewPts)
    End Function

    ' Unit normal of the side P1-P2 pointing away from the inside (Sgn 1 for counter-clockwise corners).
    Private Shared Function OutNormal(ByVal P1 As Point3d, ByVal P2 As Point3d, ByVal Sgn As Double) As Vector2d
        Dim Len As Double = Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
        Return New Vector2d(Sgn * (P2.Y - P1.Y) / Len, -Sgn * (P2.X - P1.X) / Len)
    End Function

    ''' <summary>A new region (not in any database) bounded by the corners.</summary>
    Public Function ToRegion() As Autodesk.AutoCAD.DatabaseServices.Region
        Using BndPly As Polyline = DirectCast(SupExtPoint3d.ToPolyline(_Corners.Flattened(_Corners(0).Z)), Polyline)
            BndPly.Closed = True
            Return DirectCast(Autodesk.AutoCAD.DatabaseServices.Region.CreateFromCurves(New DBObjectCollection From {BndPly})(0), Autodesk.AutoCAD.DatabaseServices.Region)
        End Using
    End Function

End Class
