Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Layer table commands that work on the layers of the objects the user selects: set current, lock, freeze, turn
''' off (and their restore over the whole table), select, erase and join (move) the objects of those layers.
''' </summary>
Public Module LayCmdUtils

    ' The distinct layer names of the selected objects; Nothing when the selection is cancelled or empty.
    Private Function PickLayers(ByVal PmtStr As String) As List(Of String)
        ActEdt.WriteMessage(vbLf & "DS> " & PmtStr)
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection()
        If SelRes.Status <> PromptStatus.OK Then Return Nothing
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Return SelRes.Value.GetObjectIds.Select(Function(Oid) CType(Oid.GetObject(OpenMode.ForRead), Entity).Layer).Distinct(StringComparer.OrdinalIgnoreCase).ToList
        End Using
    End Function

    ' The entities on the named layers in every layout space (model and paper), or in the current space only.
    Private Function LayerObjects(ByVal LayNms As List(Of String), ByVal CurSpc As Boolean) As List(Of ObjectId)
        Dim ObjIds As New List(Of ObjectId)
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each BtrId As ObjectId In CType(ActDbs.BlockTableId.GetObject(OpenMode.ForRead), BlockTable)
                Dim BtrObj As BlockTableRecord = BtrId.GetObject(OpenMode.ForRead)
                If Not BtrObj.IsLayout OrElse (CurSpc AndAlso BtrId <> ActDbs.CurrentSpaceId) Then Continue For
                For Each Oid As ObjectId In BtrObj
                    If LayNms.Contains(CType(Oid.GetObject(OpenMode.ForRead), Entity).Layer, StringComparer.OrdinalIgnoreCase) Then ObjIds.Add(Oid)
                Next
            Next
        End Using
        Return ObjIds
    End Function

    '*[LayTblSet] Makes the layer of the picked object current.
    Public Sub SetCurrent()
        SetCommandHelp(ActEdt, "")
        Dim EntRes As PromptEntityResult = ActEdt.GetEntity(New PromptEntityOptions(vbLf & "DS> Select Object on Layer to make Current:"))
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim EntObj As Entity = EntRes.ObjectId.GetObject(OpenMode.ForRead)
            ActDbs.Clayer = EntObj.LayerId
            Trn.Commit()
            EchoString(ActEdt, "DS> Current Layer: " & EntObj.Layer, True)
        End Using
    End Sub

    '*[LayTblLok/LayTblFrz/LayTblOff] Locks (1), freezes (2) or turns off (3) the layers of the selected objects.
    Public Sub TableProcess(ByVal PrcMod As Integer)
        SetCommandHelp(ActEdt, "")
        Dim ModNam As String = {"", "Locked", "Frozen", "Turned Off"}(PrcMod)
        Dim LayNms As List(Of String) = PickLayers("Select Objects on Layers to be " & ModNam & " ...")
        If LayNms Is Nothing Then Exit Sub
        Dim LayCnt As Integer = 0
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim LayTbl As LayerTable = ActDbs.LayerTableId.GetObject(OpenMode.ForRead)
            For Each LayNam As String In LayNms
                Dim LayRec As LayerTableRecord = LayTbl(LayNam).GetObject(OpenMode.ForWrite)
                Select Case PrcMod
                    Case 1 : LayRec.IsLocked = True
                    Case 2
                        ' The current layer cannot be frozen: it is left as it is.
                        If LayRec.ObjectId = ActDbs.Clayer Then
                            EchoString(ActEdt, "DS> Current Layer [" & LayNam & "] cannot be Frozen", True)
                            Continue For
                        End If
                        LayRec.IsFrozen = True
                    Case 3 : LayRec.IsOff = True
                End Select
                LayCnt += 1
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> Total of [" & LayCnt & "] Layers " & ModNam, True)
    End Sub

    '*[LayTblUnl/LayTblThw/LayTblOnn] Unlocks (1), thaws (2) or turns on (3) every layer of the drawing.
    Public Sub TableRestore(ByVal PrcMod As Integer)
        SetCommandHelp(ActEdt, "")
        Dim LayCnt As Integer = 0
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each LayId As ObjectId In CType(ActDbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)
                Dim LayRec As LayerTableRecord = LayId.GetObject(OpenMode.ForRead)
                If {LayRec.IsLocked, LayRec.IsFrozen, LayRec.IsOff}(PrcMod - 1) = False Then Continue For
                LayRec.UpgradeOpen()
                Select Case PrcMod
                    Case 1 : LayRec.IsLocked = False
                    Case 2 : LayRec.IsFrozen = False
                    Case 3 : LayRec.IsOff = False
                End Select
                LayCnt += 1
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> Total of [" & LayCnt & "] Layers " & {"Unlocked", "Thawed", "Turned On"}(PrcMod - 1), True)
    End Sub

    '*[LayLitObj] Selects every object of the current space on the layers of the selected objects.
    Public Sub SelectObjects()
        SetCommandHelp(ActEdt, "")
        Dim LayNms As List(Of String) = PickLayers("Select Objects on Layers to Select ...")
        If LayNms Is Nothing Then Exit Sub
        Dim ObjIds As List(Of ObjectId) = LayerObjects(LayNms, True)
        ActEdt.SetImpliedSelection(ObjIds.ToArray)
        EchoString(ActEdt, "DS> Total of [" & ObjIds.Count & "] Objects Selected on [" & LayNms.Count & "] Layers", True)
    End Sub

    '*[LayTblEra] Erases every object, in model space and the layouts, on the layers of the selected objects (locked ones too).
    Public Sub EraseObjects()
        SetCommandHelp(ActEdt, "")
        Dim LayNms As List(Of String) = PickLayers("Select Objects on Layers to be Erased ...")
        If LayNms Is Nothing Then Exit Sub
        Dim ObjIds As List(Of ObjectId) = LayerObjects(LayNms, False)
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each Oid As ObjectId In ObjIds
                Oid.GetObject(OpenMode.ForWrite, False, True).Erase()
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> Total of [" & ObjIds.Count & "] Objects Erased on [" & LayNms.Count & "] Layers", True)
    End Sub

    '*[LayTblJoi] Moves every object on the layers of the selected objects onto the layer of one picked object.
    Public Sub MoveObjects()
        SetCommandHelp(ActEdt, "")
        Dim LayNms As List(Of String) = PickLayers("Select Objects on Layers to be Joined ...")
        If LayNms Is Nothing Then Exit Sub
        Dim EntRes As PromptEntityResult = ActEdt.GetEntity(New PromptEntityOptions(vbLf & "DS> Select Object on Target Layer:"))
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim TarLay As ObjectId = CType(EntRes.ObjectId.GetObject(OpenMode.ForRead), Entity).LayerId
            Dim ObjIds As List(Of ObjectId) = LayerObjects(LayNms, False)
            For Each Oid As ObjectId In ObjIds
                CType(Oid.GetObject(OpenMode.ForWrite, False, True), Entity).LayerId = TarLay
            Next
            Trn.Commit()
            EchoString(ActEdt, "DS> Total of [" & ObjIds.Count & "] Objects Moved to Layer " & CType(TarLay.GetObject(OpenMode.ForRead), LayerTableRecord).Name, True)
        End Using
    End Sub

End Module
