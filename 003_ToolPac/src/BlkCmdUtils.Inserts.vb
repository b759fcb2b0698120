Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Block inserts scaled, copied at a scale, replaced, updated from their definition and listed with their
''' nested blocks; block definitions redefined from the drawing files of the same name.
''' </summary>
Partial Public Module BlkCmdUtils

    ''' <summary>The inserts the user selects (Nothing when none).</summary>
    Private Function PickInserts(ByVal PmtTxt As String) As ObjectId()
        ' The prompt text is echoed before selecting because GetSelection is called without prompt
        ' options of its own. The DXF start filter "INSERT" lets only block references be chosen.
        ' Any status other than OK yields Nothing, which every caller tests before going on.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & PmtTxt)
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "INSERT")}))
        Return If(SelRes.Status = PromptStatus.OK, SelRes.Value.GetObjectIds, Nothing)
    End Function

    ''' <summary>The insert the user picks (Null when cancelled).</summary>
    Private Function PickInsert(ByVal PmtTxt As String) As ObjectId
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> " & PmtTxt)
        EntOpt.SetRejectMessage(vbLf & "DS> Not a block insert!")
        ' Passing True means an exact class match, so objects of classes derived from
        ' BlockReference are rejected as well.
        EntOpt.AddAllowedClass(GetType(BlockReference), True)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        ' A cancelled pick gives ObjectId.Null, which each caller tests with IsNull.
        Return If(EntRes.Status = PromptStatus.OK, EntRes.ObjectId, ObjectId.Null)
    End Function

    ''' <summary>A positive number, the last one given offered as the default (0 when cancelled).</summary>
    Private Function AskFactor(ByVal RegKey As String) As Double
        ' Zero and negative input are refused, so an accepted value is always positive; this frees
        ' 0 to stand for a cancelled prompt. The default is read under the caller's key, so each
        ' command keeps its own last factor.
        Dim DblOpt As New PromptDoubleOptions(vbLf & "DS> Scale factor:") With {.AllowZero = False, .AllowNegative = False,
            .DefaultValue = GenRegistry.RegGetValue("ToolPac", RegKey, "SclFac", 1.0)}
        Dim DblRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(DblOpt)
        If DblRes.Status <> PromptStatus.OK Then Return 0
        ' The value is stored only after OK, so cancelling leaves the previous default in place.
        GenRegistry.RegPutValue("ToolPac", RegKey, "SclFac", DblRes.Value)
        Return DblRes.Value
    End Function

    ''' <summary>The insert's attribute values by tag.</summary>
    Private Function AttValues(ByVal BlkRef As BlockReference) As Dictionary(Of String, String)
        Dim AttDic As New Dictionary(Of String, String)
        For Each AttOid As ObjectId In BlkRef.AttributeCollection
            Dim AttRef As AttributeReference = CType(AttOid.GetObject(OpenMode.ForRead), AttributeReference)
            ' Assigning through the indexer instead of Add means a repeated tag overwrites the
            ' earlier value rather than throwing. The dictionary compares tags case-sensitively.
            AttDic(AttRef.Tag) = AttRef.TextString
        Next
        Return AttDic
    End Function

    ''' <summary>Builds the insert's attributes again from its definition, each keeping the value its tag had.</summary>
    Private Sub AttRebuild(ByVal Trx As Transaction, ByVal BlkRef As BlockReference, ByVal AttDic As Dictionary(Of String, String))
        ' All existing references are erased first, so tags dropped from the definition vanish.
        ' Their values must already have been captured with AttValues, because nothing can be read
        ' back after this.
        For Each AttOid As ObjectId In BlkRef.AttributeCollection
            Trx.GetObject(AttOid, OpenMode.ForWrite).Erase()
        Next
        ' Each attribute definition of the block the insert points to now yields a new reference.
        ' SetAttributeFromBlock with the insert's BlockTransform places it by the insert's
        ' position, scale and rotation.
        For Each EntOid As ObjectId In CType(Trx.GetObject(BlkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            Dim AttDef As AttributeDefinition = TryCast(Trx.GetObject(EntOid, OpenMode.ForRead), AttributeDefinition)
            If AttDef Is Nothing Then Continue For
            Dim AttRef As New AttributeReference
            AttRef.SetAttributeFromBlock(AttDef, BlkRef.BlockTransform)
            ' Tags missing from the dictionary keep the definition's default text. Example: old
            ' values {A:"1", B:"2"} and a definition with A and C give A "1", C its default, and B
            ' gone.
            If AttDic.ContainsKey(AttDef.Tag) Then AttRef.TextString = AttDic(AttDef.Tag)
            BlkRef.AttributeCollection.AppendAttribute(AttRef)
            Trx.AddNewlyCreatedDBObject(AttRef, True)
        Next
    End Sub

    '*[BlkSclIns] Scales the selected inserts about their insertion points to the factor given.
    Public Sub Scale()
        Dim InsIds As ObjectId() = PickInserts("Select inserts to scale ...")
        If InsIds Is Nothing Then Exit Sub
        Dim SclFac As Double = AskFactor("BlkSclIns")
        If SclFac = 0 Then Exit Sub
        Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each InsOid As ObjectId In InsIds
                ' Example: an insert with X 2 and Y 4 at factor 3 is scaled by 1.5 about its
                ' position, giving X 3 and Y 6. With a mirrored X of -2 the ratio is still 1.5, so
                ' the mirror is kept and X becomes -3.
                Dim BlkRef As BlockReference = CType(Trx.GetObject(InsOid, OpenMode.ForWrite), BlockReference)
                ' The X scale becomes the factor; Y and Z keep their ratio to it and the attributes follow.
                BlkRef.TransformBy(Matrix3d.Scaling(SclFac / Math.Abs(BlkRef.ScaleFactors.X), BlkRef.Position))
            Next
            Trx.Commit()
        End Using
        ' The count is every selected insert, since none is skipped.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & InsIds.Length & " insert(s) scaled to " & SclFac & ".")
    End Sub

    '*[BlkSclCpy] Copies the picked insert's block as a new block drawn at the factor given, inserted where the user picks.
    Public Sub ScaleCopy()
        Dim Edt As Editor = SupExtEditor.ActEdt
        Dim InsOid As ObjectId = PickInsert("Select insert to copy:")
        If InsOid.IsNull Then Exit Sub
        Dim SclFac As Double = AskFactor("BlkSclCpy")
        If SclFac = 0 Then Exit Sub
        ' Each Exit Sub inside this block leaves without Commit, so disposing the transaction
        ' discards the work and no block or insert is left behind.
        Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim BlkRef As BlockReference = CType(Trx.GetObject(InsOid, OpenMode.ForRead), BlockReference)
            ' The default name joins the block name and the factor, e.g. "Door" at 0.5 offers
            ' "Door_0.5".
            Dim StrOpt As New PromptStringOptions(vbLf & "DS> New block name:") With {.DefaultValue = BlkRef.Name & "_" & SclFac}
            Dim StrRes As PromptResult = Edt.GetString(StrOpt)
            If StrRes.Status <> PromptStatus.OK Then Exit Sub
            ' The block table is opened for write here because it serves both the name check and
            ' the later Add.
            Dim BlkTbl As BlockTable = CType(Trx.GetObject(SupExtDatabase.ActDbs.BlockTableId, OpenMode.ForWrite), BlockTable)
            ' The name is checked before the point is asked for, so a bad or taken name ends the
            ' command at once.
            If Not SupExtEditor.ValidName(Edt, StrRes.StringResult) OrElse BlkTbl.Has(StrRes.StringResult) Then
                SupExtEditor.EchoString(Edt, "DS> Invalid or existing block name: " & StrRes.StringResult)
                Exit Sub
            End If
            Dim PntRes As PromptPointResult = Edt.GetPoint(New PromptPointOptions(vbLf & "DS> Insertion point:"))
            If PntRes.Status <> PromptStatus.OK Then Exit Sub
            Dim SrcBlk As BlockTableRecord = CType(Trx.GetObject(BlkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            Dim NewBlk As New BlockTableRecord With {.Name = StrRes.StringResult}
            BlkTbl.Add(NewBlk)
            Trx.AddNewlyCreatedDBObject(NewBlk, True)
            ' Scaling about the source's origin, which the new block also gets as its origin,
            ' keeps the base point fixed. A point 10 units from it ends up 20 units away at factor
            ' 2.
            Dim SclMat As Matrix3d = Matrix3d.Scaling(SclFac, SrcBlk.Origin)
            For Each EntOid As ObjectId In SrcBlk
                ' Every entity of the source, attribute definitions included, is cloned, so the
                ' source block stays as it was.
                Dim NewEnt As Entity = CType(Trx.GetObject(EntOid, OpenMode.ForRead).Clone, Entity)
                NewEnt.TransformBy(SclMat)
                NewBlk.AppendEntity(NewEnt)
                Trx.AddNewlyCreatedDBObject(NewEnt, True)
            Next
            NewBlk.Origin = SrcBlk.Origin
            ' The insert scale is 1.0 because the size is already built into the new definition.
            ' The rotation and the attribute values by tag come from the picked insert.
            Dim NewRef As BlockReference = SupExtEditor.ActSpc.AddInsert(NewBlk, PntRes.Value, 1.0, BlkRef.Rotation, AttValues(BlkRef))
            NewRef.Layer = BlkRef.Layer
            Trx.Commit()
        End Using
        SupExtEditor.EchoString(Edt, "DS> Block copied at scale " & SclFac & ".")
    End Sub

    '*[BlkRepIns] Puts the picked insert's block in place of the selected inserts' blocks, attribute values kept by tag.
    Public Sub Replacement()
        Dim InsIds As ObjectId() = PickInserts("Select inserts to replace ...")
        If InsIds Is Nothing Then Exit Sub
        Dim NewOid As ObjectId = PickInsert("Select insert of the replacement block:")
        If NewOid.IsNull Then Exit Sub
        Dim RepQty As Integer = 0
        Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' The target is the definition behind the picked insert.
            Dim BlkOid As ObjectId = CType(Trx.GetObject(NewOid, OpenMode.ForRead), BlockReference).BlockTableRecord
            For Each InsOid As ObjectId In InsIds
                Dim BlkRef As BlockReference = CType(Trx.GetObject(InsOid, OpenMode.ForWrite), BlockReference)
                ' Inserts already of that block, including the picked one if it was also selected,
                ' are left alone and not counted.
                If BlkRef.BlockTableRecord = BlkOid Then Continue For
                ' The values must be read before the block is switched, since AttRebuild erases
                ' the old references.
                Dim AttDic As Dictionary(Of String, String) = AttValues(BlkRef)
                BlkRef.BlockTableRecord = BlkOid
                AttRebuild(Trx, BlkRef, AttDic)
                RepQty += 1
            Next
            Trx.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & RepQty & " insert(s) replaced.")
    End Sub

    '*[BlkUpdIns] Builds the selected inserts' attributes again from their definitions: new tags added, dropped ones removed.
    Public Sub ReInsert()
        Dim InsIds As ObjectId() = PickInserts("Select inserts to update ...")
        If InsIds Is Nothing Then Exit Sub
        Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each InsOid As ObjectId In InsIds
                Dim BlkRef As BlockReference = CType(Trx.GetObject(InsOid, OpenMode.ForWrite), BlockReference)
                ' Each insert keeps the values of tags its definition still has. The count reports
                ' every selected insert.
                AttRebuild(Trx, BlkRef, AttValues(BlkRef))
            Next
            Trx.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & InsIds.Length & " insert(s) updated.")
    End Sub

    '*[BlkNesLst] Lists the blocks nested in the picked insert's block, each level indented, with their counts.
    Public Sub NestedList()
        Dim InsOid As ObjectId = PickInsert("Select insert to list:")
        If InsOid.IsNull Then Exit Sub
        Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim BlkRef As BlockReference = CType(Trx.GetObject(InsOid, OpenMode.ForRead), BlockReference)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & BlkRef.Name)
            ' Level 1 indents the first nested line by two spaces, and each deeper level adds two
            ' more.
            NestedLines(Trx, BlkRef.BlockTableRecord, 1)
        End Using
    End Sub

    Private Sub NestedLines(ByVal Trx As Transaction, ByVal BlkOid As ObjectId, ByVal NesLvl As Integer)
        ' Only the direct children that are block references are taken. The query is lazy and runs
        ' when GroupBy enumerates it.
        Dim NesRefs = CType(Trx.GetObject(BlkOid, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).
            Select(Function(EntOid) TryCast(Trx.GetObject(EntOid, OpenMode.ForRead), BlockReference)).Where(Function(NesRef) NesRef IsNot Nothing)
        ' Grouping by definition gives one line per block with its count. Example: three "Bolt"
        ' inserts and one "Nut" that holds two "Washer" inserts print "Bolt (3)", "Nut (1)" and
        ' then "Washer (2)" indented one step further. Recursion runs once per group, so deeper
        ' counts are not multiplied by the outer count.
        For Each NesGrp In NesRefs.GroupBy(Function(NesRef) NesRef.BlockTableRecord)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & New String(" "c, NesLvl * 2) & NesGrp.First.Name & " (" & NesGrp.Count & ")")
            NestedLines(Trx, NesGrp.Key, NesLvl + 1)
        Next
    End Sub

    '*[BlkVisStd] Makes a standard block (Block_State) of each visibility state of the picked insert's dynamic block.
    Public Sub DynVisToStd()
        Dim InsOid As ObjectId = PickInsert("Select dynamic block insert:")
        If InsOid.IsNull Then Exit Sub
        Dim NewQty As Integer = 0
        Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim BlkRef As BlockReference = CType(Trx.GetObject(InsOid, OpenMode.ForRead), BlockReference)
            ' Leaving here without Commit aborts the transaction, so nothing changes.
            If Not BlkRef.IsDynamicBlock Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Not a dynamic block!") : Exit Sub
            ' The name comes from the dynamic block's own definition, so the new names follow it.
            Dim DynNam As String = CType(Trx.GetObject(BlkRef.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord).Name
            Dim BlkTbl As BlockTable = CType(Trx.GetObject(SupExtDatabase.ActDbs.BlockTableId, OpenMode.ForRead), BlockTable)
            For Each DynPrp As DynamicBlockReferenceProperty In BlkRef.DynamicBlockReferencePropertyCollection
                ' Any property whose name begins with "Visibility" is used. If there are several,
                ' states from each are made.
                If Not DynPrp.PropertyName.StartsWith("Visibility", StringComparison.OrdinalIgnoreCase) Then Continue For
                For Each VisSta As Object In DynPrp.GetAllowedValues
                    ' Example: a block "Valve" with states "Open" and "Closed" gives "Valve_Open"
                    ' and "Valve_Closed".
                    Dim StdNam As String = DynNam & "_" & CStr(VisSta)
                    ' An existing block is never overwritten; it is reported and not counted.
                    If BlkTbl.Has(StdNam) Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Skipped, block exists: " & StdNam) : Continue For
                    ' A passing insert of the dynamic block shows the state and is turned into the standard block.
                    Dim TmpRef As New BlockReference(BlkRef.Position, BlkRef.DynamicBlockTableRecord)
                    SupExtEditor.ActSpc.AppendEntity(TmpRef)
                    Trx.AddNewlyCreatedDBObject(TmpRef, True)
                    ' The matching property on the passing insert is found by exact name and set
                    ' to the state.
                    TmpRef.DynamicBlockReferencePropertyCollection.Cast(Of DynamicBlockReferenceProperty).First(Function(TmpPrp As DynamicBlockReferenceProperty) TmpPrp.PropertyName = DynPrp.PropertyName).Value = VisSta
                    ' ConvertToStaticBlock adds the named block from the insert's current look,
                    ' which is why the block table only needed reading. The insert is erased
                    ' afterwards so nothing stays in the space.
                    TmpRef.ConvertToStaticBlock(StdNam)
                    TmpRef.Erase()
                    NewQty += 1
                Next
            Next
            Trx.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & NewQty & " standard block(s) made.")
    End Sub

    '*[BlkRedQui] Redefines the picked insert's block from the drawing file of its name in the drawing's folder.
    Public Sub Redefine()
        Dim InsOid As ObjectId = PickInsert("Select insert to redefine:")
        If InsOid.IsNull Then Exit Sub
        Dim BlkNam As String
        Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' The name is read in a short transaction that closes before the file is read and
            ' inserted.
            BlkNam = CType(Trx.GetObject(InsOid, OpenMode.ForRead), BlockReference).Name
        End Using
        ' The file is expected in the folder DwgPath returns, named after the block with ".dwg".
        Dim DwgFil As String = Path.Combine(SupExtEditor.DwgPath(SupExtEditor.ActEdt), BlkNam & ".dwg")
        SupExtEditor.EchoString(SupExtEditor.ActEdt, If(RedefineFrom(BlkNam, DwgFil), "DS> Block " & BlkNam & " redefined from " & DwgFil, "DS> Drawing File Missing: " & DwgFil))
    End Sub

    ''' <summary>Redefines the block from the drawing file's model space; False when the file is missing.</summary>
    Friend Function RedefineFrom(ByVal BlkNam As String, ByVal DwgFil As String) As Boolean
        ' Only the file's existence is checked; any other failure is not turned into False.
        If Not File.Exists(DwgFil) Then Return False
        ' The side database is disposed once its contents have been inserted.
        Using DwgDat As Database = DwgSideDb.ReadDwg(DwgFil)
            ' Passing True as the last argument keeps the side database intact while its model
            ' space is copied in as the block of this name, so inserts of that name show the new
            ' contents.
            SupExtDatabase.ActDbs.Insert(BlkNam, DwgDat, True)
        End Using
        Return True
    End Function

End Module
