Imports Autodesk.AutoCAD.DatabaseServices

Public Module SupExtBlockRef

    ''' <summary>
    ''' The pieces an insert (or other entity) explodes into, not in the drawing: attribute
    ''' definitions are left out and copies of the insert's attributes added; with ExpNst nested
    ''' inserts are exploded too. The caller disposes the pieces.
    ''' </summary>
    Public Function ExplodedObjects(ByVal BlkEnt As Entity, ByVal ExpNst As Boolean) As List(Of Entity)
        Dim EntLst As New List(Of Entity)
        Dim ExpCol As New DBObjectCollection
        BlkEnt.Explode(ExpCol)
        For Each ExpEnt As Entity In ExpCol
            If TypeOf ExpEnt Is AttributeDefinition Then
                ExpEnt.Dispose()
            ElseIf ExpNst AndAlso TypeOf ExpEnt Is BlockReference Then
                EntLst.AddRange(ExplodedObjects(ExpEnt, True)) : ExpEnt.Dispose()
            Else
                EntLst.Add(ExpEnt)
            End If
        Next
        If TypeOf BlkEnt Is BlockReference Then
            For Each AttOid As ObjectId In CType(BlkEnt, BlockReference).AttributeCollection
                EntLst.Add(CType(AttOid.GetObject(OpenMode.ForRead).Clone, Entity))
            Next
        End If
        Return EntLst
    End Function

End Module
