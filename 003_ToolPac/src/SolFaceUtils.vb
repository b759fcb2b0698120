Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>Explodes 3D solids to 3D faces through the host's STL output.</summary>
Public Module SolFaceUtils

    ''' <summary>
    ''' Replaces each selected 3D solid by 3D faces, one per facet of the ASCII STL the solid writes
    ''' to a temporary file, with the solid's properties.
    ''' </summary>
    Public Sub ExplodeToFaces()
        SetCommandHelp(ActEdt, "")
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "3DSOLID")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim FacCnt As Integer = 0
        Dim StlFil As String = Path.Combine(Path.GetTempPath, "ToolPacFaces.stl")
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each Oid As ObjectId In SelRes.Value.GetObjectIds
                Dim SolEnt As Solid3d = DirectCast(Trn.GetObject(Oid, OpenMode.ForWrite), Solid3d)
                SolEnt.StlOut(StlFil, True)
                Dim SpcRec As BlockTableRecord = DirectCast(Trn.GetObject(SolEnt.OwnerId, OpenMode.ForWrite), BlockTableRecord)
                ' Each "vertex x y z" line is a corner; every three make one facet.
                Dim VtxPts As New List(Of Point3d)
                For Each StlLin As String In File.ReadLines(StlFil)
                    Dim LinPrt As String() = StlLin.Trim.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                    If LinPrt.Length = 4 AndAlso LinPrt(0) = "vertex" Then
                        VtxPts.Add(New Point3d(Val(LinPrt(1)), Val(LinPrt(2)), Val(LinPrt(3))))
                    End If
                Next
                For Idx As Integer = 0 To VtxPts.Count - 3 Step 3
                    Dim NewFac As New Face(VtxPts(Idx), VtxPts(Idx + 1), VtxPts(Idx + 2), VtxPts(Idx + 2), True, True, True, True)
                    NewFac.SetPropertiesFrom(SolEnt)
                    SpcRec.AppendEntity(NewFac)
                    Trn.AddNewlyCreatedDBObject(NewFac, True)
                    FacCnt += 1
                Next
                SolEnt.Erase()
            Next
            Trn.Commit()
        End Using
        File.Delete(StlFil)
        EchoString(ActEdt, "DS> " & CStr(SelRes.Value.GetObjectIds.Length) & " Solid(s) Exploded to " & CStr(FacCnt) & " Face(s)", True)
    End Sub

End Module
