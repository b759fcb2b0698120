Imports Autodesk.AutoCAD.DatabaseServices

Public Module SupExtDimension

    ''' <summary>The text of the dimension: the MText in its block of graphics (opened for read), or Nothing.</summary>
    Public Function Mtext(ByVal DimObj As Dimension) As MText
        For Each EntOid As ObjectId In CType(DimObj.DimBlockId.GetObject(OpenMode.ForRead), BlockTableRecord)
            Dim DimMtx As MText = TryCast(EntOid.GetObject(OpenMode.ForRead), MText)
            If DimMtx IsNot Nothing Then Return DimMtx
        Next
        Return Nothing
    End Function

End Module
