Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>Block inserts placed at picked points, moved to layers named by an attribute, or given anonymous copies of their blocks.</summary>
Partial Public Module BlkCmdUtils

    ''' <summary>A block of the drawing asked for by name (the last one is the default); "" when cancelled or not found.</summary>
    Private Function InsBlock(ByVal ObjKey As String) As String
        Dim PmtNam As New PromptStringOptions(vbLf & "DS> Block Name:") With {.AllowSpaces = True}
        PmtNam.DefaultValue = GenRegistry.RegGetValue("ToolPac", ObjKey, "BlkNam", "")
        Dim PmtRes As PromptResult = ActEdt.GetString(PmtNam)
        If PmtRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(PmtRes.StringResult) Then Return ""
        Using ThisTrx As Transaction = ActDbs.TransactionManager.StartTransaction
            If SupExtDatabase.BlockRecByName(ActDbs, PmtRes.StringResult, OpenMode.ForRead) Is Nothing Then
                EchoString(ActEdt, "DS> Block Not Found: " & PmtRes.StringResult)
                Return ""
            End If
        End Using
        GenRegistry.RegPutValue("ToolPac", ObjKey, "BlkNam", PmtRes.StringResult)
        Return PmtRes.StringResult
    End Function

    ''' <summary>Scale and rotation asked for after the block, with the last ones as defaults; False when cancelled.</summary>
    Private Function InsScaleRot(ByVal ObjKey As String, ByRef InsScl As Double, ByRef InsRot As Double) As Boolean
        Dim PmtScl As New PromptDoubleOptions(vbLf & "DS> Scale:") With {.AllowZero = False, .AllowNegative = False}
        PmtScl.DefaultValue = GenRegistry.RegGetValue("ToolPac", ObjKey, "InsScl", 1.0)
        Dim SclRes As PromptDoubleResult = ActEdt.GetDouble(PmtScl)
        If SclRes.Status <> PromptStatus.OK Then Return False
        Dim PmtRot As New PromptDoubleOptions(vbLf & "DS> Rotation Angle:")
        PmtRot.DefaultValue = GenRegistry.RegGetValue("ToolPac", ObjKey, "InsRot", 0.0)
        Dim RotRes As PromptDoubleResult = ActEdt.GetDouble(PmtRot)
        If RotRes.Status <> PromptStatus.OK Then Return False
        GenRegistry.RegPutValue("ToolPac", ObjKey, "InsScl", SclRes.Value)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "InsRot", RotRes.Value)
        InsScl = SclRes.Value
        ' The angle is typed in degrees.
        InsRot = GenDouble.ToRadians(RotRes.Value)
        Return True
    End Function

    ''' <summary>One insert of the named block in the current space, its attributes at their defaults.</summary>
    Private Sub InsAdd(ByVal BlkNam As String, ByVal InsPnt As Point3d, ByVal InsScl As Double, ByVal InsRot As Double)
        Using ThisTrx As Transaction = ActDbs.TransactionManager.StartTransaction
            SupExtBlockRec.AddInsert(ActSpc, SupExtDatabase.BlockRecByName(ActDbs, BlkNam, OpenMode.ForRead), InsPnt, InsScl, InsRot, Nothing)
            ThisTrx.Commit()
        End Using
    End Sub

    ''' <summary>Inserts a block once: name, point, scale and rotation.</summary>
    Public Sub InsertSingle()
        Call SetCommandHelp(ActEdt, "BlkInsSng")
        Dim BlkNam As String = InsBlock("BlkInsSng")
        If BlkNam = "" Then Exit Sub
        Dim PtrIns As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> Insertion Point:"))
        If PtrIns.Status <> PromptStatus.OK Then Exit Sub
        Dim InsScl, InsRot As Double
        If Not InsScaleRot("BlkInsSng", InsScl, InsRot) Then Exit Sub
        InsAdd(BlkNam, PtrIns.Value, InsScl, InsRot)
    End Sub

    ''' <summary>Inserts a block at each point picked, at one scale and rotation, until Enter.</summary>
    Public Sub InsertMulti()
        Call SetCommandHelp(ActEdt, "BlkInsMul")
        Dim BlkNam As String = InsBlock("BlkInsMul")
        If BlkNam = "" Then Exit Sub
        Dim InsScl, InsRot As Double
        If Not InsScaleRot("BlkInsMul", InsScl, InsRot) Then Exit Sub
        Dim InsCnt As Integer = 0
        Do
            Dim PtrIns As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> Insertion Point <Done>:") With {.AllowNone = True})
            If PtrIns.Status <> PromptStatus.OK Then Exit Do
            InsAdd(BlkNam, PtrIns.Value, InsScl, InsRot)
            InsCnt += 1
        Loop
        EchoString(ActEdt, "DS> " & InsCnt & " Block(s) Inserted")
    End Sub

    ''' <summary>Puts each selected insert on the layer named by the value of its attribute of the given tag (made when missing).</summary>
    Public Sub LayerByAttr()
        Call SetCommandHelp(ActEdt, "BlkLayAtt")
        Const ObjKey As String = "BlkLayAtt"
        Dim PmtTag As New PromptStringOptions(vbLf & "DS> Attribute Tag:")
        PmtTag.DefaultValue = GenRegistry.RegGetValue("ToolPac", ObjKey, "AttTag", "")
        Dim TagRes As PromptResult = ActEdt.GetString(PmtTag)
        If TagRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(TagRes.StringResult) Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "AttTag", TagRes.StringResult)
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "INSERT")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim MovCnt As Integer = 0
        Using ThisTrx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each BlkOid As ObjectId In SelRes.Value.GetObjectIds
                Dim BlkRef As BlockReference = CType(BlkOid.GetObject(OpenMode.ForWrite), BlockReference)
                For Each AttOid As ObjectId In BlkRef.AttributeCollection
                    Dim AttRef As AttributeReference = CType(AttOid.GetObject(OpenMode.ForRead), AttributeReference)
                    If Not AttRef.Tag.Equals(TagRes.StringResult, StringComparison.OrdinalIgnoreCase) Then Continue For
                    ' An empty value, or one no layer may be named, leaves the insert where it is.
                    Dim LayNam As String = AttRef.TextString.Trim
                    If GenStrings.IsValid(LayNam) AndAlso ValidName(ActEdt, LayNam) Then
                        BlkRef.LayerId = SupExtDatabase.LayerAdd(ActDbs, LayNam, 7)
                        MovCnt += 1
                    End If
                    Exit For
                Next
            Next
            ThisTrx.Commit()
        End Using
        EchoString(ActEdt, "DS> " & MovCnt & " Block(s) Moved")
    End Sub

    ''' <summary>Gives the selected inserts an anonymous copy of their block, one copy per block, so they no longer follow its definition.</summary>
    Public Sub MakeAnonymous()
        Call SetCommandHelp(ActEdt, "BlkMakAno")
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "INSERT")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim AnoCnt As Integer = 0
        Using ThisTrx As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim BlkTbl As BlockTable = CType(ActDbs.BlockTableId.GetObject(OpenMode.ForWrite), BlockTable)
            Dim AnoDic As New Dictionary(Of ObjectId, ObjectId)
            For Each RefOid As ObjectId In SelRes.Value.GetObjectIds
                Dim BlkRef As BlockReference = CType(RefOid.GetObject(OpenMode.ForWrite), BlockReference)
                Dim SrcRec As BlockTableRecord = CType(BlkRef.BlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord)
                ' Inserts of anonymous blocks and external references stay as they are.
                If SrcRec.IsAnonymous OrElse SrcRec.IsFromExternalReference Then Continue For
                If Not AnoDic.ContainsKey(SrcRec.ObjectId) Then
                    Dim AnoRec As New BlockTableRecord With {.Name = "*U", .Origin = SrcRec.Origin}
                    AnoDic.Add(SrcRec.ObjectId, BlkTbl.Add(AnoRec))
                    ThisTrx.AddNewlyCreatedDBObject(AnoRec, True)
                    For Each EntOid As ObjectId In SrcRec
                        Dim EntCpy As Entity = CType(CType(EntOid.GetObject(OpenMode.ForRead), Entity).Clone, Entity)
                        AnoRec.AppendEntity(EntCpy)
                        ThisTrx.AddNewlyCreatedDBObject(EntCpy, True)
                    Next
                End If
                BlkRef.BlockTableRecord = AnoDic(SrcRec.ObjectId)
                AnoCnt += 1
            Next
            ThisTrx.Commit()
        End Using
        EchoString(ActEdt, "DS> " & AnoCnt & " Block(s) Made Anonymous")
    End Sub

End Module
