Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>Face conversion of surfaces: 3D faces joined into one mesh, or meshes split into 3D faces.</summary>
Public Module FacCmdUtils

    ''' <summary>
    ''' Converts the selected 3D faces into one SubDMesh (corners they share become one vertex), or the
    ''' selected meshes into one triangular 3D face per triangle. The source entities are erased.
    ''' </summary>
    Public Sub FaceCmds()
        Call SetCommandHelp(ActEdt, "")
        Const strKey As String = "SurFacCon"
        Dim pKwd As New PromptKeywordOptions(vbCrLf & "DS> Convert To:")
        pKwd.Keywords.Add("Mesh")
        pKwd.Keywords.Add("Faces")
        pKwd.Keywords.Default = CType(GenRegistry.RegGetValue("ToolPac", strKey, "FacOpt", "Mesh"), String)
        Dim pOpt As PromptResult = ActEdt.GetKeywords(pKwd)
        If pOpt.Status <> PromptStatus.OK Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", strKey, "FacOpt", pOpt.StringResult)
        Dim pToMsh As Boolean = pOpt.StringResult = "Mesh"
        Dim pFlt As New SelectionFilter({New TypedValue(DxfCode.Start, If(pToMsh, "3DFACE", "MESH,POLYLINE"))})
        Dim pSet As PromptSelectionResult = ActEdt.GetSelection(pFlt)
        If pSet.Status <> PromptStatus.OK Then Exit Sub

        Dim pCnt As Integer = 0
        Using pTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim pBtr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            If pToMsh Then
                ' Each face is its corner count then the indices of its corners in pPts.
                Dim pPts As New List(Of Point3d), pIdx As New Int32Collection, pFst As Entity = Nothing
                For Each pId As ObjectId In pSet.Value.GetObjectIds
                    Dim pFac As Face = pId.GetObject(OpenMode.ForWrite)
                    Dim pUni As List(Of Point3d) = pFac.UniquePoints
                    ' A face collapsed to a line or a point has no area to keep.
                    If pUni.Count < 3 Then Continue For
                    pIdx.Add(pUni.Count)
                    For Each pPnt As Point3d In pUni
                        If Not pPts.Contains(pPnt) Then pPts.Add(pPnt)
                        pIdx.Add(pPts.IndexOf(pPnt))
                    Next
                    If pFst Is Nothing Then pFst = pFac
                    pFac.Erase()
                    pCnt += 1
                Next
                If pCnt > 0 Then
                    Dim pMsh As New SubDMesh
                    pMsh.SetDatabaseDefaults()
                    pMsh.SetSubDMesh(pPts.ToCollection, pIdx, 0)
                    pMsh.SetPropertiesFrom(pFst)
                    pBtr.AppendEntity(pMsh)
                    pTrn.AddNewlyCreatedDBObject(pMsh, True)
                End If
            Else
                For Each pId As ObjectId In pSet.Value.GetObjectIds
                    Dim pEnt As Entity = pId.GetObject(OpenMode.ForWrite)
                    ' Plain polylines pass the filter too; they have no faces and are left alone.
                    If Not (TypeOf pEnt Is SubDMesh OrElse TypeOf pEnt Is PolyFaceMesh OrElse TypeOf pEnt Is PolygonMesh) Then Continue For
                    For Each pT As Triangle In pEnt.Triangles
                        Dim pFac As New Face(pT.PointA, pT.PointB, pT.PointC, pT.PointC, True, True, True, True)
                        pFac.SetPropertiesFrom(pEnt)
                        pBtr.AppendEntity(pFac)
                        pTrn.AddNewlyCreatedDBObject(pFac, True)
                        pCnt += 1
                    Next
                    pEnt.Erase()
                Next
            End If
            pTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & pCnt & If(pToMsh, " Faces Joined into a Mesh", " Faces Created"))
    End Sub

End Module
