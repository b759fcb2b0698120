Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The batch dialog many commands share: it opens each listed drawing, does one job on it, saves it
''' when the job changed something and reports per file. FrmOpt, set by the command before the form
''' is made, names the job; an empty FrmOpt (DwgPrcMul) leaves the choice to the Process list.
''' </summary>
Public Class DwgProcess
    ''' <summary>
    ''' In the shown code, this is used only as the help topic key.
    ''' </summary>
    Private ObjKey As String = "DwgPrcMul"
    ''' <summary>Per job: the FrmOpt that names it, its caption and the labels of its two fields ("" hides one).</summary>
    Private ReadOnly JobDef(,) As String = {
        {"Blocks", "Extract Attributes", "Output File:", "Block Name:"},
        {"Delete", "Delete Objects", "Object Type:", "Layer:"},
        {"Extract", "Extract Text", "Output File:", "Layer:"},
        {"Layer", "Rename Layer", "Old Name:", "New Name:"},
        {"PropSet", "Set Drawing Property", "Property:", "Value:"},
        {"Purge", "Purge Unused", "", ""},
        {"Redefine", "Redefine Blocks", "Block Folder:", "Block Name:"},
        {"Rename", "Rename Symbol", "Old Name:", "New Name:"},
        {"Repath", "Repath References", "Old Path:", "New Path:"},
        {"Replace", "Find and Replace", "Find:", "Replace:"},
        {"SetVar", "Set Variable", "Variable:", "Value:"},
        {"States", "Restore Layer State", "State Name:", ""},
        {"Tables", "Extract Tables", "Output File:", ""}}
    ''' <summary>The jobs that only read: their lines go to the output file and the drawings are not saved.</summary>
    Private ReadOnly ExtJob As String() = {"Blocks", "Extract", "Tables"}
    ''' <summary>
    ''' Collects CSV lines from every drawing in one run. Accept clears it first and writes it once
    ''' at the end for the reading jobs, and RunJob counts how much it grew for each drawing.
    ''' </summary>
    Private ReadOnly OutLst As New List(Of String)

    ''' <summary>
    ''' The checks run in this order: rows present, a job chosen, then the first field filled when
    ''' it is shown. Only the first field is required.
    ''' </summary>
    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If DwgLst.PrcLst.Rows.Count = 0 Then
            MsgBox("No Files Selected To Process", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, Text)
        ElseIf JobLst.SelectedIndex < 0 Then
            MsgBox("No Process Selected", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, Text)
        ElseIf FstTxt.Visible AndAlso IsInvalid(FstTxt.Text) Then
            MsgBox(FstLbl.Text.TrimEnd(":"c) & " Field Blank", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, Text)
        Else
            ' JobLst is filled in JobDef order at load, so the list index is also the row of
            ' JobDef.
            Dim JobKey As String = JobDef(JobLst.SelectedIndex, 0)
            OutLst.Clear()
            For Each WrkRow As DataGridViewRow In DwgLst.PrcLst.Rows
                Dim DwgFil As String = CStr(WrkRow.Cells(0).Value), MsgTxt As String = ""
                If Not File.Exists(DwgFil) Then
                    MsgTxt = "Skipped, Drawing File Missing!"
                ElseIf File.Exists(Path.ChangeExtension(DwgFil, "dwl")) Then
                    MsgTxt = "Skipped, Drawing Lock Found!"
                ElseIf DwgVersInt(DwgFil) > DwgVersMax() Then
                    MsgTxt = "Skipped, Drawing Version Higher!"
                End If
                ' A missing file reports 0. NewSize starts equal to OldSize, so a drawing that is
                ' not saved shows the same size in both columns.
                Dim OldSize As Long = If(File.Exists(DwgFil), FileLen(DwgFil), 0)
                Dim NewSize As Long = OldSize
                If MsgTxt = "" Then
                    ' A drawing the job fails on keeps its file as it was, and the next one is tried.
                    Try
                        Using DwgDat As Database = DwgSideDb.ReadDwg(DwgFil)
                            Dim ItmCnt As Integer
                            Using Trn As Transaction = DwgDat.TransactionManager.StartTransaction
                                ' The transaction is committed even when nothing changed. Whether
                                ' the file is written is decided below, from the count.
                                ItmCnt = RunJob(JobKey, DwgDat, Trn, DwgFil)
                                Trn.Commit()
                            End Using
                            ' A change job saves only when it changed at least one item. The
                            ' reading jobs count lines written but never save.
                            If ItmCnt > 0 AndAlso Not ExtJob.Contains(JobKey) Then
                                ' The backup is overwritten on each run that saves.
                                If DwgBak.Checked Then File.Copy(DwgFil, Path.ChangeExtension(DwgFil, "bak"), True)
                                ' Saved beside it first, so the drawing is only replaced once the save has finished.
                                DwgDat.SaveAs(Path.ChangeExtension(DwgFil, "tmp"), DwgVersion.Current)
                                ' The old drawing is removed only after the temporary copy exists,
                                ' and the copy then takes its name.
                                File.Delete(DwgFil)
                                File.Move(Path.ChangeExtension(DwgFil, "tmp"), DwgFil)
                                NewSize = FileLen(DwgFil)
                                MsgTxt = "Processed, " & ItmCnt & " Item(s), Drawing File Updated!"
                            Else
                                MsgTxt = "Processed, " & ItmCnt & " Item(s), Drawing File Read!"
                            End If
                        End Using
                    Catch ex As Exception
                        ' The exception's message goes to the row, and the loop moves on to the
                        ' next drawing.
                        MsgTxt = "Skipped, " & ex.Message
                    End Try
                End If
                ' Sizes are in KB with no decimals; for example, 3000 bytes is 2.93 KB, which
                ' shows as "3KB".
                WrkRow.Cells(1).Value = Format(OldSize / 1024, "0") & "KB"
                WrkRow.Cells(2).Value = Format(NewSize / 1024, "0") & "KB"
                WrkRow.Cells(3).Value = MsgTxt
                ' The result is echoed to the command line. DoEvents lets the grid repaint between
                ' drawings.
                EchoString(ActEdt, "DS> " & Path.GetFileName(DwgFil) & ": " & MsgTxt)
                DoEvents()
            Next
            ' For the reading jobs, the first field is the output path. The file is overwritten,
            ' and it is written even when no lines were found.
            If ExtJob.Contains(JobKey) Then File.WriteAllLines(FstTxt.Text, OutLst)
        End If
    End Sub

    ''' <summary>Does the job on one drawing in its transaction; gives the number of items changed or written.</summary>
    Private Function RunJob(ByVal JobKey As String, ByVal Dbs As Database, ByVal Trn As Transaction, ByVal DwgFil As String) As Integer
        ' The two fields are read again for each drawing. Their meaning depends on the job, as
        ' labelled in JobDef.
        Dim Fst As String = FstTxt.Text, Snd As String = SndTxt.Text
        ' A blank name or layer field takes everything.
        Dim Flt As String = If(IsValid(Snd), Snd.ToUpper, "*")
        ' OldCnt marks the list length before this drawing, so the return value counts only this
        ' drawing's lines.
        Dim ChgCnt As Integer, OldCnt As Integer = OutLst.Count
        Select Case JobKey
            Case "Blocks"
                ' Each attribute of a matching reference becomes one line: file, block name,
                ' handle, tag and value.
                For Each BlkRef As BlockReference In Ents(Dbs, Trn).OfType(Of BlockReference).Where(Function(WrkRef) WrkRef.Name.ToUpper Like Flt)
                    For Each AttOid As ObjectId In BlkRef.AttributeCollection
                        Dim AttRef As AttributeReference = Trn.GetObject(AttOid, OpenMode.ForRead)
                        OutLst.Add(Csv(DwgFil, BlkRef.Name, BlkRef.Handle.ToString, AttRef.Tag, AttRef.TextString))
                    Next
                Next
            Case "Extract"
                ' One line per text on a matching layer. For MText, the Text property gives the
                ' string without its format codes.
                For Each TxtEnt As Entity In Ents(Dbs, Trn).Where(Function(WrkEnt) (TypeOf WrkEnt Is DBText OrElse TypeOf WrkEnt Is MText) AndAlso WrkEnt.Layer.ToUpper Like Flt)
                    OutLst.Add(Csv(DwgFil, TxtEnt.Layer, If(TypeOf TxtEnt Is MText, CType(TxtEnt, MText).Text, CType(TxtEnt, DBText).TextString)))
                Next
            Case "Tables"
                For Each TblEnt As Table In Ents(Dbs, Trn).OfType(Of Table)
                    For RowIdx As Integer = 0 To TblEnt.Rows.Count - 1
                        ' One line per table row: file, table handle, then each column's cell text
                        ' in order.
                        Dim CelTxt = Enumerable.Range(0, TblEnt.Columns.Count).Select(Function(ColIdx) TblEnt.Cells(RowIdx, ColIdx).TextString)
                        OutLst.Add(Csv({DwgFil, TblEnt.Handle.ToString}.Concat(CelTxt).ToArray))
                    Next
                Next
            Case "Delete"
                ' The first field is a Like pattern on the DXF class name. For example, "*TEXT"
                ' matches both TEXT and MTEXT. The entities come open for read, so each is
                ' upgraded before it is erased.
                For Each WrkEnt As Entity In Ents(Dbs, Trn).Where(Function(DelEnt) DelEnt.ObjectId.ObjectClass.DxfName Like Fst.ToUpper AndAlso DelEnt.Layer.ToUpper Like Flt)
                    WrkEnt.UpgradeOpen() : WrkEnt.Erase() : ChgCnt += 1
                Next
            Case "Replace"
                ' Text, multiline text and the attributes of block references; the match is case-sensitive.
                For Each TxtEnt As Entity In Ents(Dbs, Trn, True).Where(Function(WrkEnt) TypeOf WrkEnt Is DBText OrElse TypeOf WrkEnt Is MText)
                    ' For MText, the search and the replacement both run on Contents, which still
                    ' holds the format codes.
                    Dim OldTxt As String = If(TypeOf TxtEnt Is MText, CType(TxtEnt, MText).Contents, CType(TxtEnt, DBText).TextString)
                    If Not OldTxt.Contains(Fst) Then Continue For
                    TxtEnt.UpgradeOpen() : ChgCnt += 1
                    ' Every occurrence in the string is replaced, but the entity is counted once.
                    If TypeOf TxtEnt Is MText Then CType(TxtEnt, MText).Contents = OldTxt.Replace(Fst, Snd) Else CType(TxtEnt, DBText).TextString = OldTxt.Replace(Fst, Snd)
                Next
            Case "Layer", "Rename"
                ' Rename Layer looks only in the layer table. Rename Symbol tries five tables, so
                ' a name found in several of them is renamed in each and counted once per table.
                Dim TblOid As ObjectId() = If(JobKey = "Layer", {Dbs.LayerTableId}, {Dbs.BlockTableId, Dbs.DimStyleTableId, Dbs.LayerTableId, Dbs.LinetypeTableId, Dbs.TextStyleTableId})
                For Each SymTbl As SymbolTable In TblOid.Select(Function(WrkOid) Trn.GetObject(WrkOid, OpenMode.ForRead))
                    If Not SymTbl.Has(Fst) Then Continue For
                    Dim SymRec As SymbolTableRecord = Trn.GetObject(SymTbl(Fst), OpenMode.ForWrite)
                    SymRec.Name = Snd : ChgCnt += 1
                Next
            Case "PropSet"
                ' The builder starts from the current summary, so the fields that are not set keep
                ' their values.
                Dim SumBld As New DatabaseSummaryInfoBuilder(Dbs.SummaryInfo)
                Dim PrpInf = GetType(DatabaseSummaryInfoBuilder).GetProperty(Fst, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                ' A name that is not one of the summary's own properties is a custom property.
                If PrpInf IsNot Nothing AndAlso PrpInf.CanWrite Then PrpInf.SetValue(SumBld, Snd) Else SumBld.CustomPropertyTable(Fst) = Snd
                ' The whole summary is assigned back, and this counts as one change per drawing.
                Dbs.SummaryInfo = SumBld.ToDatabaseSummaryInfo : ChgCnt += 1
            Case "SetVar"
                ' A drawing's own variables are properties of its database under the same names.
                CallByName(Dbs, Fst, CallType.Let, Snd) : ChgCnt += 1
            Case "Purge"
                ' Adds whatever count PurgeAll returns for this drawing.
                ChgCnt += PurgeAll(Dbs)
            Case "States"
                ' Counts one only when the named state exists; otherwise the drawing is left alone
                ' and, with no other change, is not saved.
                If Dbs.LayerStateManager.HasLayerState(Fst) Then Dbs.LayerStateManager.RestoreLayerState(Fst, ObjectId.Null, 0, CType(1023, LayerStateMasks)) : ChgCnt += 1
            Case "Redefine"
                ' A block with a drawing of its name in the folder takes that drawing's objects.
                For Each WrkBtr As BlockTableRecord In Recs(Dbs, Trn).Where(Function(BlkRec) Not BlkRec.Name.StartsWith("*") AndAlso Not BlkRec.IsFromExternalReference AndAlso BlkRec.Name.ToUpper Like Flt)
                    ' The first field is the folder. A block named Door is redefined from Door.dwg
                    ' in it. Anonymous (*) blocks and external references are passed over.
                    Dim BlkFil As String = Path.Combine(Fst, WrkBtr.Name & ".dwg")
                    If Not File.Exists(BlkFil) Then Continue For
                    ' The source drawing is read into a side database with no document and is
                    ' disposed after each block.
                    Using SrcDbs As New Database(False, True)
                        SrcDbs.ReadDwgFile(BlkFil, FileShare.Read, True, Nothing)
                        Dbs.Insert(WrkBtr.Name, SrcDbs, True) : ChgCnt += 1
                    End Using
                Next
            Case "Repath"
                ' External reference and image paths that begin with the old path take the new one in its place.
                Dim NewPth = Function(OldPth As String) If(OldPth.StartsWith(Fst, StringComparison.OrdinalIgnoreCase), Snd & OldPth.Substring(Fst.Length), OldPth)
                For Each WrkBtr As BlockTableRecord In Recs(Dbs, Trn).Where(Function(BlkRec) BlkRec.IsFromExternalReference AndAlso NewPth(BlkRec.PathName) <> BlkRec.PathName)
                    WrkBtr.UpgradeOpen() : WrkBtr.PathName = NewPth(WrkBtr.PathName) : ChgCnt += 1
                Next
                ' The image definitions sit in the ACAD_IMAGE_DICT entry of the named objects
                ' dictionary. Each is opened for write, but only the ones whose path changes are
                ' set and counted.
                Dim NodDic As DBDictionary = Trn.GetObject(Dbs.NamedObjectsDictionaryId, OpenMode.ForRead)
                If NodDic.Contains("ACAD_IMAGE_DICT") Then
                    For Each DicEnt As DBDictionaryEntry In CType(Trn.GetObject(NodDic.GetAt("ACAD_IMAGE_DICT"), OpenMode.ForRead), DBDictionary)
                        Dim ImgDef As RasterImageDef = Trn.GetObject(DicEnt.Value, OpenMode.ForWrite)
                        If NewPth(ImgDef.SourceFileName) <> ImgDef.SourceFileName Then ImgDef.SourceFileName = NewPth(ImgDef.SourceFileName) : ChgCnt += 1
                    Next
                End If
        End Select
        ' Items changed plus lines this drawing added to OutLst; Accept saves only when this is
        ' above zero.
        Return ChgCnt + OutLst.Count - OldCnt
    End Function

    ''' <summary>The block table's records, open for read.</summary>
    Private Function Recs(ByVal Dbs As Database, ByVal Trn As Transaction) As List(Of BlockTableRecord)
        ' Every record is included, including the layouts, anonymous blocks and external
        ' references. Callers filter the list.
        Return CType(Trn.GetObject(Dbs.BlockTableId, OpenMode.ForRead), BlockTable).Cast(Of ObjectId).Select(Function(BtrOid) CType(Trn.GetObject(BtrOid, OpenMode.ForRead), BlockTableRecord)).ToList
    End Function

    ''' <summary>The entities of model and paper space, open for read; with WthAtt the block references' attributes too.</summary>
    Private Function Ents(ByVal Dbs As Database, ByVal Trn As Transaction, Optional ByVal WthAtt As Boolean = False) As List(Of Entity)
        Dim EntLst As New List(Of Entity)
        ' IsLayout picks model space and each paper space layout, so objects in block definitions
        ' are not included.
        For Each WrkBtr As BlockTableRecord In Recs(Dbs, Trn).Where(Function(BlkRec) BlkRec.IsLayout)
            For Each EntOid As ObjectId In WrkBtr
                Dim WrkEnt As Entity = Trn.GetObject(EntOid, OpenMode.ForRead)
                EntLst.Add(WrkEnt)
                ' A reference's attributes follow it in the list, so Replace can reach attribute
                ' text.
                If WthAtt AndAlso TypeOf WrkEnt Is BlockReference Then EntLst.AddRange(CType(WrkEnt, BlockReference).AttributeCollection.Cast(Of ObjectId).Select(Function(AttOid) CType(Trn.GetObject(AttOid, OpenMode.ForRead), Entity)))
            Next
        Next
        Return EntLst
    End Function

    ''' <summary>One line of the output file: the values quoted and comma separated.</summary>
    Private Function Csv(ParamArray ValStr As String()) As String
        ' Each value is quoted, and any quotes inside are doubled; for example, a"b becomes
        ' "a""b".
        Return String.Join(",", ValStr.Select(Function(WrkStr) """" & WrkStr.Replace("""", """""") & """"))
    End Function

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' The caption and labels come from JobDef. An empty label hides both the label and its box,
    ''' and with no job selected, both fields are hidden.
    ''' </summary>
    Private Sub JobLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles JobLst.SelectedIndexChanged
        Dim JobIdx As Integer = JobLst.SelectedIndex
        Text = "ToolPac " & If(JobIdx < 0, "Drawing Process", JobDef(JobIdx, 1))
        FstLbl.Text = If(JobIdx < 0, "", JobDef(JobIdx, 2)) : SndLbl.Text = If(JobIdx < 0, "", JobDef(JobIdx, 3))
        FstLbl.Visible = FstLbl.Text <> "" : FstTxt.Visible = FstLbl.Visible
        SndLbl.Visible = SndLbl.Text <> "" : SndTxt.Visible = SndLbl.Visible
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The backup choice is kept under the shared "AppGenSet" key rather than this form's key.
        RegPutValue("ToolPac", "AppGenSet", "DwgBak", DwgBak.Checked)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Close()
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If DarkTheme(ActEdt) Then SetDark(Me, AppUseBlu)
        DwgBak.Checked = CBool(RegGetValue("ToolPac", "AppGenSet", "DwgBak", True))
        JobLst.Items.AddRange(Enumerable.Range(0, JobDef.GetLength(0)).Select(Function(JobIdx) JobDef(JobIdx, 1)).ToArray)
        ' The row whose column 0 equals FrmOpt is selected. With no match, such as an empty
        ' FrmOpt, the index is -1 and nothing is selected.
        JobLst.SelectedIndex = Enumerable.Range(0, JobDef.GetLength(0)).Where(Function(JobIdx) JobDef(JobIdx, 0) = FrmOpt).DefaultIfEmpty(-1).First
        ' Called directly so that the labels and caption are set even when the index stays -1 and
        ' no change event fires.
        JobLst_SelectedIndexChanged(JobLst, EventArgs.Empty)
        ' KeyPreview lets Escape reach the form's KeyDown handler whichever control has focus.
        KeyPreview = True
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        ShowHelp(ActEdt, ObjKey)
    End Sub

End Class
