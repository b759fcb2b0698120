Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Module SupExtSurface

    ''' <summary>
    ''' Where the segment Pnt1-Pnt2 first meets the surface's faces (the crossing nearest Pnt1),
    ''' or an invalid (NaN) point when it does not.
    ''' </summary>
    Public Function Intersection(ByVal SrfObj As Surface, ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d) As Point3d
        Dim SegVec As Vector3d = Pnt1.GetVectorTo(Pnt2), BstPar As Double = Double.MaxValue
        For Each TriObj As Triangle In SrfObj.Triangles
            ' Solves Pnt1 + t * SegVec = A + u * Edg1 + v * Edg2 for t, u and v (Moller-Trumbore).
            Dim Edg1 As Vector3d = TriObj.PointA.GetVectorTo(TriObj.PointB), Edg2 As Vector3d = TriObj.PointA.GetVectorTo(TriObj.PointC)
            Dim PrpVec As Vector3d = SegVec.CrossProduct(Edg2), DetVal As Double = Edg1.DotProduct(PrpVec)
            If Math.Abs(DetVal) <= 0.000000000001 * SegVec.Length * Edg1.Length * Edg2.Length Then Continue For
            Dim OrgVec As Vector3d = TriObj.PointA.GetVectorTo(Pnt1), QrtVec As Vector3d = OrgVec.CrossProduct(Edg1)
            Dim UVal As Double = OrgVec.DotProduct(PrpVec) / DetVal, VVal As Double = SegVec.DotProduct(QrtVec) / DetVal
            Dim TVal As Double = Edg2.DotProduct(QrtVec) / DetVal
            If UVal >= 0 AndAlso VVal >= 0 AndAlso UVal + VVal <= 1 AndAlso TVal >= 0 AndAlso TVal <= 1 Then BstPar = Math.Min(BstPar, TVal)
        Next
        If BstPar > 1 Then Return New Point3d(Double.NaN, Double.NaN, Double.NaN)
        Return Pnt1 + SegVec * BstPar
    End Function

End Module
