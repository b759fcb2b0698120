Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Module SupExtRegion

    ''' <summary>
    ''' The region's loops as closed polylines (not in the database) with its properties: its
    ''' exploded edges chained end to end, arcs followed with short chords.
    ''' </summary>
    <Extension()> Public Function ToPolylines(ByVal RegObj As Region) As DBObjectCollection
        Dim PlyCol As New DBObjectCollection
        Dim EdgCol As New DBObjectCollection : RegObj.Explode(EdgCol)
        Dim EdgLst As New List(Of List(Of Point3d))
        For Each EdgObj As DBObject In EdgCol
            If TypeOf EdgObj Is Curve Then EdgLst.Add(SupExtCurve.Points(DirectCast(EdgObj, Curve), New PointParms(-1)))
            EdgObj.Dispose()
        Next
        While EdgLst.Count > 0
            Dim LopLst As New List(Of Point3d)(EdgLst(0)) : EdgLst.RemoveAt(0)
            Dim EdgIdx As Integer = 0
            ' Each pass takes the edge that starts or ends where the loop now ends.
            While EdgIdx < EdgLst.Count AndAlso LopLst.First.DistanceTo(LopLst.Last) > 0.000001
                If EdgLst(EdgIdx).First.DistanceTo(LopLst.Last) <= 0.000001 Then
                    LopLst.AddRange(EdgLst(EdgIdx).Skip(1)) : EdgLst.RemoveAt(EdgIdx) : EdgIdx = 0
                ElseIf EdgLst(EdgIdx).Last.DistanceTo(LopLst.Last) <= 0.000001 Then
                    EdgLst(EdgIdx).Reverse() : LopLst.AddRange(EdgLst(EdgIdx).Skip(1)) : EdgLst.RemoveAt(EdgIdx) : EdgIdx = 0
                Else
                    EdgIdx += 1
                End If
            End While
            If LopLst.Count > 1 AndAlso LopLst.First.DistanceTo(LopLst.Last) <= 0.000001 Then LopLst.RemoveAt(LopLst.Count - 1)
            If LopLst.Count < 3 Then Continue While
            Dim PlyEnt As Curve = DirectCast(SupExtPoint3d.ToPolyline(LopLst), Curve)
            PlyEnt.SetPropertiesFrom(RegObj) : PlyEnt.Closed = True
            PlyCol.Add(PlyEnt)
        End While
        Return PlyCol
    End Function

End Module
