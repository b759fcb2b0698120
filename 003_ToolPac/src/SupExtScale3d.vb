Imports Autodesk.AutoCAD.Geometry

Public Module SupExtScale3d

    ''' <summary>The mean of the X and Y factors, for things that can only scale evenly in plan.</summary>
    Public Function Average2d(ByVal SclObj As Scale3d) As Double
        Return (SclObj.X + SclObj.Y) / 2
    End Function

End Module
