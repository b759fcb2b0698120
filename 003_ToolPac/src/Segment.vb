Imports Autodesk.AutoCAD.Geometry

''' <summary>A straight segment between two points.</summary>
Public Class Segment

    Public Property BegPnt As Point3d
    Public Property EndPnt As Point3d

    Public Sub New(ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d)
        BegPnt = Pnt1 : EndPnt = Pnt2
    End Sub

    ''' <summary>True when both ends have the same Y rounded to Decimals places.</summary>
    Public Function IsHorz(ByVal Decimals As Integer) As Boolean
        Return Math.Round(BegPnt.Y, Decimals) = Math.Round(EndPnt.Y, Decimals)
    End Function

    ''' <summary>True when both ends have the same X rounded to Decimals places.</summary>
    Public Function IsVert(ByVal Decimals As Integer) As Boolean
        Return Math.Round(BegPnt.X, Decimals) = Math.Round(EndPnt.X, Decimals)
    End Function

End Class
