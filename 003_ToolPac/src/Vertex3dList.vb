Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>Helpers for lists of Vertex3d.</summary>
Public Module Vertex3dList

    ''' <summary>The vertices' points, in order.</summary>
    <Extension()> Public Function Points(ByVal VtxLst As List(Of Vertex3d)) As List(Of Point3d)
        Return VtxLst.Select(Function(VtxObj) VtxObj.Point).ToList()
    End Function

End Module
