Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Block commands: insert counts, minsert and dynamic block conversion, and the block data links: a link ties a
''' block name to a table of a data file (read and written through GenDatabase); the table's first column is the
''' key, matched to the attribute of that tag (or to the insert's handle for HANDLE), the other columns to the
''' attributes of their tags.
''' </summary>
Partial Public Module BlkCmdUtils

    ''' <summary>The block references of a selection, or Nothing when none is made.</summary>
    Private Function SelectInserts(ByVal Edt As Editor) As ObjectId()
        Dim SelRes As PromptSelectionResult = Edt.GetSelection(New SelectionFilter({New TypedValue(CInt(DxfCode.Start), "INSERT")}))
        Return If(SelRes.Status = PromptStatus.OK, SelRes.Value.GetObjectIds, Nothing)
    End Function

    ''' <summary>The attribute references of an insert by tag.</summary>
    Friend Function AttributeDic(ByVal BlkRef As BlockReference, ByVal OpnMod As OpenMode) As Dictionary(Of String, AttributeReference)
        Dim AttDic As New Dictionary(Of String, AttributeReference)(StringComparer.OrdinalIgnoreCase)
        For Each AttOid As ObjectId In BlkRef.AttributeCollection
            Dim AttRef As AttributeReference = CType(AttOid.GetObject(OpnMod), AttributeReference)
            AttDic(AttRef.Tag) = AttRef
        Next
        Return AttDic
    End Function

    ''' <summary>Lists the selected block references by block name with their counts.</summary>
    Public Sub CountInserts()
        Dim Edt As Editor = ActEdt()
        Dim InsOid() As ObjectId = SelectInserts(Edt)
        If InsOid Is Nothing Then Exit Sub
        Dim CntDic As New SortedDictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each WrkOid As ObjectId In InsOid
                Dim BlkNam As String = CType(Trx.GetObject(WrkOid, OpenMode.ForRead), BlockReference).Name
                CntDic(BlkNam) = If(CntDic.ContainsKey(BlkNam), CntDic(BlkNam), 0) + 1
            Next
            Trx.Commit()
        End Using
        For Each BlkCnt In CntDic
            EchoString(Edt, "DS> " & BlkCnt.Key & ": " & BlkCnt.Value)
        Next
        EchoString(Edt, "DS> Total of (" & InsOid.Length & ") Inserts of (" & CntDic.Count & ") Blocks")
    End Sub

    ''' <summary>Replaces each selected minsert by single inserts, one for each row and column.</summary>
    Public Sub Minsert()
        Dim Edt As Editor = ActEdt()
        Dim InsOid() As ObjectId = SelectInserts(Edt)
        If InsOid Is Nothing Then Exit Sub
        Dim InsCnt As Integer
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each WrkOid As ObjectId In InsOid
                Dim MinBlk As MInsertBlock = TryCast(Trx.GetObject(WrkOid, OpenMode.ForWrite), MInsertBlock)
                If MinBlk Is Nothing Then Continue For
                Dim SpcRec As BlockTableRecord = CType(Trx.GetObject(MinBlk.OwnerId, OpenMode.ForWrite), BlockTableRecord)
                Dim BlkRec As BlockTableRecord = CType(Trx.GetObject(MinBlk.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                Dim AttVal As New Dictionary(Of String, String)
                For Each AttPai In AttributeDic(MinBlk, OpenMode.ForRead) : AttVal(AttPai.Key) = AttPai.Value.TextString : Next
                ' Rows and columns run along the minsert's own rotated axes.
                Dim ColVec As Vector3d = New Vector3d(Math.Cos(MinBlk.Rotation), Math.Sin(MinBlk.Rotation), 0) * MinBlk.ColumnSpacing
                Dim RowVec As Vector3d = New Vector3d(-Math.Sin(MinBlk.Rotation), Math.Cos(MinBlk.Rotation), 0) * MinBlk.RowSpacing
                For RowIdx As Integer = 0 To MinBlk.Rows - 1
                    For ColIdx As Integer = 0 To MinBlk.Columns - 1
                        Dim NewRef As BlockReference = SpcRec.AddInsert(BlkRec, MinBlk.Position + ColVec * ColIdx + RowVec * RowIdx, 1, MinBlk.Rotation, AttVal)
                        NewRef.ScaleFactors = MinBlk.ScaleFactors
                        NewRef.SetPropertiesFrom(MinBlk)
                        InsCnt += 1
                    Next
                Next
                MinBlk.Erase()
            Next
            Trx.Commit()
        End Using
        EchoString(Edt, "DS> Total of (" & InsCnt & ") Inserts Created")
    End Sub

    ''' <summary>Turns the selected dynamic block references into references of static copies of their blocks.</summary>
    Public Sub DynToStatic()
        Dim Edt As Editor = ActEdt()
        Dim InsOid() As ObjectId = SelectInserts(Edt)
        If InsOid Is Nothing Then Exit Sub
        Dim InsCnt As Integer
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim BlkTbl As BlockTable = CType(Trx.GetObject(ActDbs.BlockTableId, OpenMode.ForRead), BlockTable)
            For Each WrkOid As ObjectId In InsOid
                Dim BlkRef As BlockReference = CType(Trx.GetObject(WrkOid, OpenMode.ForWrite), BlockReference)
                If Not BlkRef.IsDynamicBlock Then Continue For
                ' The static copy is named after the dynamic block with the first free number.
                Dim DynNam As String = CType(Trx.GetObject(BlkRef.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord).Name
                Dim NumIdx As Integer = 1
                While BlkTbl.Has(DynNam & "_" & NumIdx) : NumIdx += 1 : End While
                BlkRef.ConvertToStaticBlock(DynNam & "_" & NumIdx)
                InsCnt += 1
            Next
            Trx.Commit()
        End Using
        EchoString(Edt, "DS> Total of (" & InsCnt & ") Dynamic Blocks Converted")
    End Sub

#Region "Data links"

    ''' <summary>The data links as (block, file, table), kept in the settings.</summary>
    Friend Function LinkList() As List(Of String())
        Return GenRegistry.RegGetValue("ToolPac", "BlkDatLnk", "LnkLst", "").Split({"|"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(LnkStr) LnkStr.Split("¦"c)).ToList
    End Function

    Friend Sub LinkSave(ByVal LnkLst As IEnumerable(Of String()))
        GenRegistry.RegPutValue("ToolPac", "BlkDatLnk", "LnkLst", String.Join("|", LnkLst.Select(Function(LnkArr) String.Join("¦", LnkArr))))
    End Sub

    ''' <summary>The references of the named block, opened for write (none when there is no such block).</summary>
    Private Function BlockInserts(ByVal Trx As Transaction, ByVal BlkNam As String) As List(Of BlockReference)
        Dim BlkRec As BlockTableRecord = BlockRecByName(ActDbs, BlkNam, OpenMode.ForRead)
        If BlkRec Is Nothing Then Return New List(Of BlockReference)
        Return BlkRec.GetBlockReferenceIds(True, False).Cast(Of ObjectId).Select(Function(InsOid) CType(Trx.GetObject(InsOid, OpenMode.ForWrite), BlockReference)).ToList
    End Function

    ''' <summary>An insert's key: its handle for the key column HANDLE, else the value of the attribute of that tag.</summary>
    Private Function InsertKey(ByVal BlkRef As BlockReference, ByVal AttDic As Dictionary(Of String, AttributeReference), ByVal KeyNam As String) As String
        If String.Equals(KeyNam, "HANDLE", StringComparison.OrdinalIgnoreCase) Then Return BlkRef.Handle.ToString
        Dim AttRef As AttributeReference = Nothing
        Return If(AttDic.TryGetValue(KeyNam, AttRef), AttRef.TextString, Nothing)
    End Function

    ''' <summary>Sets the attributes of the inserts from the row of their key (row 0 the column names); gives the number updated.</summary>
    Private Function FillAttributes(ByVal BlkRefs As IEnumerable(Of BlockReference), ByVal AllDat As String(,)) As Integer
        If AllDat.GetLength(0) < 2 Then Return 0
        Dim RowDic As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For RowIdx As Integer = AllDat.GetUpperBound(0) To 1 Step -1 : RowDic(AllDat(RowIdx, 0) & "") = RowIdx : Next
        Dim UpdCnt As Integer
        For Each BlkRef As BlockReference In BlkRefs
            Dim AttDic As Dictionary(Of String, AttributeReference) = AttributeDic(BlkRef, OpenMode.ForWrite)
            Dim KeyStr As String = InsertKey(BlkRef, AttDic, AllDat(0, 0))
            Dim RowIdx As Integer
            If KeyStr Is Nothing OrElse Not RowDic.TryGetValue(KeyStr, RowIdx) Then Continue For
            For ColIdx As Integer = 1 To AllDat.GetUpperBound(1)
                Dim AttRef As AttributeReference = Nothing
                If AttDic.TryGetValue(AllDat(0, ColIdx) & "", AttRef) Then AttRef.TextString = AllDat(RowIdx, ColIdx) & ""
            Next
            UpdCnt += 1
        Next
        Return UpdCnt
    End Function

    ''' <summary>Sets the attributes of the inserts of the current space from a table of a data file.</summary>
    Public Sub DataImport()
        Dim Edt As Editor = ActEdt()
        Dim FilRes As PromptResult = Edt.GetString(New PromptStringOptions(vbLf & "Data file name:") With {.AllowSpaces = True})
        If FilRes.Status <> PromptStatus.OK Then Exit Sub
        If Not IO.File.Exists(FilRes.StringResult) Then EchoString(Edt, "DS> Data file not found") : Exit Sub
        Dim TblLst As List(Of String) = GenDatabase.DbGetTableList(FilRes.StringResult)
        If TblLst.Count = 0 Then Exit Sub
        Dim TblIdx As Integer = 0
        If TblLst.Count > 1 Then
            Dim IntRes As PromptIntegerResult = ListSelect(Edt, TblLst, "Select table")
            If IntRes.Status <> PromptStatus.OK Then Exit Sub
            TblIdx = IntRes.Value - 1
        End If
        Dim AllDat As String(,) = GenDatabase.DbGetAllData(FilRes.StringResult, TblLst(TblIdx))
        Dim UpdCnt As Integer
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            UpdCnt = FillAttributes(ActSpc.Cast(Of ObjectId).Select(Function(EntOid) TryCast(Trx.GetObject(EntOid, OpenMode.ForRead), BlockReference)).Where(Function(BlkRef) BlkRef IsNot Nothing).ToList, AllDat)
            Trx.Commit()
        End Using
        EchoString(Edt, "DS> Total of (" & UpdCnt & ") Blocks Updated")
    End Sub

    ''' <summary>Sets the attributes of the linked blocks from their data sources.</summary>
    Public Sub UpdateAllBlocks()
        Dim UpdCnt As Integer
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each LnkArr As String() In LinkList()
                UpdCnt += FillAttributes(BlockInserts(Trx, LnkArr(0)), GenDatabase.DbGetAllData(LnkArr(1), LnkArr(2)))
            Next
            Trx.Commit()
        End Using
        EchoString(ActEdt, "DS> Total of (" & UpdCnt & ") Blocks Updated")
    End Sub

    ''' <summary>Writes the attributes of the linked blocks to their data sources: the row of each key is updated, or added.</summary>
    Public Sub UpdateDataSource()
        Dim RowCnt As Integer
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each LnkArr As String() In LinkList()
                Dim BlkRefs As List(Of BlockReference) = BlockInserts(Trx, LnkArr(0))
                If BlkRefs.Count = 0 Then Continue For
                Dim AllDat As String(,) = GenDatabase.DbGetAllData(LnkArr(1), LnkArr(2))
                Dim DatTbl As New DataTable("Data")
                ' A new table takes the block's tags as its columns, the first the key. The helper takes no empty
                ' (null) cells, so each cell starts as "".
                Dim ColNam As IEnumerable(Of String) = If(AllDat.GetLength(0) = 0, CType(Trx.GetObject(BlkRefs(0).BlockTableRecord, OpenMode.ForRead), BlockTableRecord).TagList,
                    Enumerable.Range(0, AllDat.GetLength(1)).Select(Function(ColIdx) AllDat(0, ColIdx)))
                For Each DatCol As String In ColNam : DatTbl.Columns.Add(New DataColumn(DatCol) With {.DefaultValue = ""}) : Next
                If AllDat.GetLength(0) > 0 Then
                    For RowIdx As Integer = 1 To AllDat.GetUpperBound(0)
                        Dim DatRow As DataRow = DatTbl.Rows.Add()
                        For ColIdx As Integer = 0 To AllDat.GetUpperBound(1) : DatRow(ColIdx) = AllDat(RowIdx, ColIdx) & "" : Next
                    Next
                End If
                If DatTbl.Columns.Count = 0 Then Continue For
                For Each BlkRef As BlockReference In BlkRefs
                    Dim AttDic As Dictionary(Of String, AttributeReference) = AttributeDic(BlkRef, OpenMode.ForRead)
                    Dim KeyStr As String = InsertKey(BlkRef, AttDic, DatTbl.Columns(0).ColumnName)
                    If KeyStr Is Nothing Then Continue For
                    Dim DatRow As DataRow = DatTbl.Rows.Cast(Of DataRow).FirstOrDefault(Function(WrkRow) String.Equals(WrkRow(0) & "", KeyStr, StringComparison.OrdinalIgnoreCase))
                    If DatRow Is Nothing Then DatRow = DatTbl.Rows.Add(KeyStr)
                    For Each DatCol As DataColumn In DatTbl.Columns
                        Dim AttRef As AttributeReference = Nothing
                        If AttDic.TryGetValue(DatCol.ColumnName, AttRef) Then DatRow(DatCol) = AttRef.TextString
                    Next
                    RowCnt += 1
                Next
                GenDatabase.DbPutDataTable(DatTbl, LnkArr(1), LnkArr(2))
            Next
            Trx.Commit()
        End Using
        EchoString(ActEdt, "DS> Total of (" & RowCnt & ") Records Written")
    End Sub

#End Region

End Module
