Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Module SupExtMesh

    ''' <summary>Moves every point of the list to elevation Elv, in place.</summary>
    <Extension()> Public Sub Flatten(ByVal PntLst As List(Of Point3d), ByVal Elv As Double)
        For i As Integer = 0 To PntLst.Count - 1
            PntLst(i) = New Point3d(PntLst(i).X, PntLst(i).Y, Elv)
        Next
    End Sub

    ''' <summary>Moves every vertex of the mesh (open for write) to elevation Elv, keeping its faces and smoothing level.</summary>
    <Extension()> Public Sub Flatten(ByVal MshObj As SubDMesh, ByVal Elv As Double)
        Dim MshDat As MeshDataCollection = SubDMesh.GetObjectMesh(MshObj, New MeshFaceterData)
        Dim NewVtx As New Point3dCollection
        For Each Pnt As Point3d In MshDat.VertexArray : NewVtx.Add(New Point3d(Pnt.X, Pnt.Y, Elv)) : Next
        MshObj.SetSubDMesh(NewVtx, MshDat.FaceArray, MshObj.SmoothLevel)
    End Sub

    ''' <summary>The faces of a mesh, surface or solid split into triangles (fans from each face's first corner).</summary>
    <Extension()> Public Function Triangles(ByVal MshEnt As Entity) As List(Of Triangle)
        Dim MshDat As MeshDataCollection = SubDMesh.GetObjectMesh(MshEnt, New MeshFaceterData)
        Dim Vtx As List(Of Point3d) = MshDat.VertexArray.Cast(Of Point3d)().ToList()
        Dim Idx As List(Of Integer) = MshDat.FaceArray.Cast(Of Integer)().ToList()
        Dim TriLst As New List(Of Triangle)
        Dim Pos As Integer = 0
        While Pos < Idx.Count
            Dim Cnt As Integer = Idx(Pos)
            For k As Integer = 2 To Cnt - 1
                TriLst.Add(New Triangle(Vtx(Idx(Pos + 1)), Vtx(Idx(Pos + k)), Vtx(Idx(Pos + k + 1))))
            Next
            Pos += Cnt + 1
        End While
        Return TriLst
    End Function

    ''' <summary>The face's corners without repeats (three for a triangular face).</summary>
    <Extension()> Public Function UniquePoints(ByVal FacObj As Face) As List(Of Point3d)
        Dim PntLst As New List(Of Point3d)
        For i As Short = 0 To 3
            If Not PntLst.Contains(FacObj.GetVertexAt(i)) Then PntLst.Add(FacObj.GetVertexAt(i))
        Next
        Return PntLst
    End Function

End Module
