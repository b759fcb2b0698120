Imports Autodesk.AutoCAD.DatabaseServices

Public Module GenDrawObjs

    ''' <summary>Zooms a drawing that is not open in the editor (e.g. one about to be saved) to its extents.</summary>
    Public Sub DbZoomExtents(ByVal Dbs As Database)
        Dbs.UpdateExt(True)
        SupExtEditor.ZoomExtents(Dbs)
    End Sub

End Module
