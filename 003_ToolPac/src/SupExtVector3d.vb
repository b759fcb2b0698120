Imports Autodesk.AutoCAD.Geometry

''' <summary>Normals (extrusion directions) against the world Z axis.</summary>
Public Module SupExtVector3d

    ''' <summary>Whether the vector points along +Z, as a normal drawn by the right-hand rule in plan.</summary>
    Public Function IsNormal(ByVal VecObj As Vector3d) As Boolean
        Return OnZAxis(VecObj) AndAlso VecObj.Z > 0
    End Function

    ''' <summary>Whether the vector points along -Z: a plan object seen from below.</summary>
    Public Function IsInverted(ByVal VecObj As Vector3d) As Boolean
        Return OnZAxis(VecObj) AndAlso VecObj.Z < 0
    End Function

    Private Function OnZAxis(ByVal VecObj As Vector3d) As Boolean
        Return Math.Abs(VecObj.X) + Math.Abs(VecObj.Y) <= 0.000000001 * VecObj.Length
    End Function

End Module
