Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.Speech.Synthesis
Imports System.Windows.Forms

Public Module AnnCmdUtils
    ''' <summary>
    ''' Rotates and moves MText and multileader text to match a picked segment. Keywords set the
    ''' modes, and one segment pick applies them to the whole selection and ends the command.
    ''' </summary>
    Public Sub AlignSegment()
        ' DsAnnAliSeg:

        SetCommandHelp(ActEdt(), "")

        ' Define program key.
        Dim UseKey As String = "AnnAliSeg"

        ' Define selection set filter.
        Dim FilterList As New List(Of TypedValue)
        FilterList.Add(New TypedValue(0, "MTEXT,MULTILEADER"))

        ' Select objects.
        ActEdt().WriteMessage(vbLf & "DS> Select Annotation Objects ...")
        Dim SelectionFilter As New SelectionFilter(FilterList.ToArray)
        Dim SelectionResult As PromptSelectionResult = ActEdt.GetSelection(SelectionFilter)
        If SelectionResult.Status <> PromptStatus.OK Then Exit Sub

        ' See if cancel during point selection.
        Dim Complete As Boolean = False

        ' Get default alignment mode.
        Dim AlignmentMode As String = RegGetValue("ToolPac", UseKey, "AliMod", "Aligned")
        Dim MovementMode As String = RegGetValue("ToolPac", UseKey, "MovMod", "Unchanged")

        Dim GapDistance As Double = RegGetValue("ToolPac", UseKey, "GapDis", 0.1)

        ' Alignment segment selection loop.
        While Complete = False

            ' Display text alignment mode and text moving mode.
            EchoString(ActEdt(), "DS> Alignment [" & AlignmentMode & "], Move [" & MovementMode & "]", True)

            ' Define prompt for selecting alignment line.
            Dim EntityOptions As New PromptEntityOptions("DS> Pick Alignment Segment:")
            ' Keywords change a mode and return to this prompt. Only a segment pick or a cancel
            ' leaves the loop, and any other status asks again.
            EntityOptions.Keywords.Add("Align")
            EntityOptions.Keywords.Add("Gap")
            EntityOptions.Keywords.Add("Move")

            ' Get alignment segment.
            Dim EntityResult As PromptEntityResult = ActEdt.GetEntity(EntityOptions)

            ' See if keyword requested.
            If EntityResult.Status = PromptStatus.Keyword Then

                Dim Answer As String = EntityResult.StringResult
                Select Case Answer
                    Case = "Align"

                        ' Define alignment modes.
                        Dim KeyOptions As New PromptKeywordOptions("DS> Alignment:")
                        KeyOptions.Keywords.Add("Aligned")
                        KeyOptions.Keywords.Add("Unchanged")
                        KeyOptions.Keywords.Default = AlignmentMode

                        ' Get alignment selection.
                        Dim KeyResult As PromptResult = ActEdt.GetKeywords(KeyOptions)
                        If KeyResult.Status = PromptStatus.OK Then AlignmentMode = KeyResult.StringResult

                    Case = "Gap"

                        ' Prompt for gap distance.
                        Dim DistanceOptions = New PromptDistanceOptions(vbCrLf & "DS> Gap Distance:")
                        DistanceOptions.AllowNone = True
                        DistanceOptions.DefaultValue = RegGetValue("ToolPac", UseKey, "GapDis", GapDistance)

                        Dim DistanceResult As PromptDoubleResult = ActEdt.GetDistance(DistanceOptions)
                        If DistanceResult.Status = PromptStatus.OK Then
                            RegPutValue("ToolPac", UseKey, "GapDis", DistanceResult.Value)
                            GapDistance = DistanceResult.Value
                        End If

                    Case = "Move"

                        ' Define movement modes.
                        Dim KeyOptions As New PromptKeywordOptions("DS> Movement:")
                        KeyOptions.Keywords.Add("Midpoint")
                        KeyOptions.Keywords.Add("Perpendicular")
                        KeyOptions.Keywords.Add("Unchanged")
                        KeyOptions.Keywords.Default = MovementMode

                        ' Get movement selection.
                        Dim KeyResult As PromptResult = ActEdt.GetKeywords(KeyOptions)
                        If KeyResult.Status = PromptStatus.OK Then MovementMode = KeyResult.StringResult

                    Case Else
                End Select

            ElseIf EntityResult.Status = PromptStatus.OK Then

                ' Get endpoints of alignment segment.
                Dim BasePoint = ActEdt.Snap("_NEA", EntityResult.PickedPoint)
                Dim MidPoint = ActEdt.Snap("_MID", BasePoint)
                Dim MovePoint = ActEdt.Snap("_END", BasePoint)

                ' Determine text angle based on alignment segment.
                Dim AlignAngle As Double = ExtMath.AngleMath(MidPoint, MovePoint)

                ' Change alignment angle of each selected object.
                Using AlignTrans = ActDbs.TransactionManager.StartTransaction

                    ' One transaction covers the whole selection, so if any object throws, none of
                    ' them change.
                    For Each ObjectId In SelectionResult.Value.GetObjectIds

                        Dim TempAnno = ObjectId.GetObject(OpenMode.ForWrite)

                        If TypeOf TempAnno Is MLeader Then

                            Dim TempLead = CType(TempAnno, MLeader)
                            Dim MT = TempLead.MText
                            ' With "Unchanged", each object keeps its own rotation.
                            If AlignmentMode = "Aligned" Then MT.Rotation = AlignAngle
                            Select Case MovementMode
                                Case = "Midpoint"
                                    ' In Midpoint mode every selected object is placed on the same
                                    ' point.
                                    MT.Location = MidPoint
                                Case = "Perpendicular"
                                    MT.Location = ActEdt.Snap("_PER", BasePoint)
                                Case Else
                            End Select
                            Dim MtxCor = Boundary(MT)
                            Dim MoveVector = MtxCor(0).GetVectorTo(MtxCor(1))
                            MT.TransformBy(Matrix3d.Displacement(MoveVector))
                            TempLead.MText = MT
                        ElseIf TypeOf TempAnno Is MText Then

                            Dim MT = CType(TempAnno, MText)

                            If AlignmentMode = "Aligned" Then MT.Rotation = AlignAngle
                            Select Case MovementMode
                                Case = "Midpoint"
                                    MT.Location = MidPoint
                                Case = "Perpendicular"
                                    MT.Location = ActEdt.Snap("_PER", BasePoint)
                                Case Else
                            End Select
                            Dim MtxCor = Boundary(MT)
                            Dim MoveVector = MtxCor(0).GetVectorTo(MtxCor(1))
                            MT.TransformBy(Matrix3d.Displacement(MoveVector))

                        End If
                    Next

                    ' End transaction.
                    AlignTrans.Commit()

                End Using

                ' End program.
                Complete = True

            ElseIf EntityResult.Status = PromptStatus.Cancel Then

                ' End program.
                Complete = True

            End If
        End While

        ' Save defaults.
        RegPutValue("ToolPac", UseKey, "AliMod", AlignmentMode)
        ' The modes are saved on cancel too, so keyword changes made before escaping carry over to
        ' the next run.
        RegPutValue("ToolPac", UseKey, "MovMod", MovementMode)

    End Sub

    ''' <summary>
    ''' Counts each distinct word across the selection, ignoring case, and shows the counts in a
    ''' sorted table.
    ''' </summary>
    Public Sub CountOccurances()
        ' DsAnnCntOcc:

        SetCommandHelp(ActEdt(), "")

        ' Select text.
        Dim AnnotationList = SelectAnnotation()
        If AnnotationList.Count <= 0 Then Exit Sub

        ' Define dictionary of strings collected and counted.
        Dim WordList As New SortedDictionary(Of String, Integer)

        ' Enter transaction.
        Using CountTrans = ActDbs.TransactionManager.StartTransaction

            ' Process each annotation object.
            For Each ObjectId In AnnotationList

                ' Get words in text and count.
                Dim Words = GetText(CountTrans.GetObject(ObjectId, OpenMode.ForWrite), False).Trim.ToUpper
                ' Text is upper-cased and split on single spaces, so "a" and "A" count as one
                ' word, and a double space yields an empty word that is counted too. For example,
                ' "A  b a" gives A 2, B 1, and 1 for the empty word.
                If IsValid(Words) Then

                    ' Collect list of individual words.
                    Dim WordStream As New List(Of String)(Words.Split(" "))

                    ' Process each word.
                    For Each SingleWord In WordStream

                        ' Add to or increment this word.
                        If Not WordList.ContainsKey(SingleWord) Then
                            WordList.Add(SingleWord, 1)
                        Else
                            Dim Cnt As Integer = WordList(SingleWord)
                            Cnt += 1
                            WordList(SingleWord) = Cnt
                        End If

                    Next

                End If
            Next

            ' Close transaction.
            CountTrans.Commit()

        End Using

        ' Display results.
        Using DGV As New DataGridView
            With DGV
                .AllowUserToAddRows = False
                .RowHeadersVisible = False
                .Columns.Add("COL001", "Word")
                .Columns.Add("COL002", "Count")
                ' SortedDictionary already yields its keys in order, so the rows need no further
                ' sort.
                For Each KVP As KeyValuePair(Of String, Integer) In WordList
                    .Rows.Add(KVP.Key, KVP.Value)
                Next
            End With
            PromptOutput(DGV)
        End Using

    End Sub

    Public Sub CountWords()
        ' DsAnnCntWrd:

        SetCommandHelp(ActEdt(), "")

        ' Select text.
        Dim AnnotationList = SelectAnnotation()
        If AnnotationList.Count <= 0 Then Exit Sub

        ' Define list of strings collected and counted.
        Dim WordList As New List(Of String)

        ' Enter transaction.
        Using CountTrans = ActDbs.TransactionManager.StartTransaction

            ' Process each annotation object.
            For Each ObjectId In AnnotationList

                ' Get words in text and count.
                Dim Words = GetText(CountTrans.GetObject(ObjectId, OpenMode.ForWrite), False).Trim.ToUpper
                ' Splitting on single spaces means runs of spaces produce empty entries, and those
                ' reach CheckAdd as well.
                If IsValid(Words) Then

                    ' Collect list of individual words.
                    Dim WordStream As New List(Of String)(Words.Split(" "))

                    ' Process each word.
                    For Each SingleWord In WordStream
                        GenStrings.CheckAdd(WordList, SingleWord)
                    Next

                End If
            Next

            ' Close transaction.
            CountTrans.Commit()

        End Using

        ' Display results.
        EchoString(ActEdt(), "DS> Total of " & CStr(WordList.Count) & " words", True)

    End Sub

    ''' <summary>
    ''' Draws a line from one base point to every selected object whose text matches the pattern.
    ''' </summary>
    Public Sub FindWithLine()
        ' DsAnnFndWth:
        ' Find occurances of string and connect with line.

        SetCommandHelp(ActEdt(), "")

        ' Select annotation objects.  Note: This routine will find text in
        ' dimensions but cannot make a drawing connection.
        Dim ObjectIds = AcdApp.PmtGetSelection("DS> Select Annotation Objects ...", New Short() {0}, New String() {"DIMENSION,INSERT,MLEADER,MTEXT,TEXT"})
        If ObjectIds.Count <= 0 Then Exit Sub

        ' Save things in case user escapes.
        Dim DefaultPattern As String = ""

        ' Get pattern to look for.
        If Not AcdApp.PmtGetString("DS> Find String: ", "", DefaultPattern) Then Exit Sub

        ' Get base point of connecting lines.
        Dim DefaultBase As EntitySupport.PointX = Nothing
        Dim BasePoint As EntitySupport.PointX = Nothing
        If Not AcdApp.PmtGetPoint("DS> Base Point: ", DefaultBase, BasePoint, False, False) Then Exit Sub

        ' Init progress.
        ProgressInit(ActEdt(), "Processing: ", ObjectIds.Count)

        ' Process found text.
        Dim BlkTblRcd As BlockTableRecord
        Dim Dbs As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
        Using DbxTrn = Dbs.TransactionManager.StartTransaction

            ' Lines always go into the current space, whichever space the matching text is in.
            BlkTblRcd = DbxTrn.GetObject(Dbs.CurrentSpaceId, OpenMode.ForWrite)
            For Each ObjectId In ObjectIds

                ' Init.
                Dim InsertPoint As New Point3d
                Dim AnnotationList As New List(Of String)

                ' Get annotation text in object.
                Dim Ent As Entity = DbxTrn.GetObject(Dbs.GetObjectId(False, New Handle(ObjectId), 0), OpenMode.ForRead)
                ' The line ends at the insertion point for blocks and text, at the text position
                ' for dimensions, and at the location for MText.
                If TypeOf Ent Is BlockReference Then

                    Dim Blk As BlockReference = Ent
                    For Each RefId As ObjectId In Blk.AttributeCollection
                        Dim Att As AttributeReference = RefId.GetObject(OpenMode.ForRead)
                        AnnotationList.Add(Att.TextString)
                    Next
                    InsertPoint = Blk.Position

                ElseIf TypeOf Ent Is Dimension Then

                    Dim Dim1 As Dimension = Ent

                    ' Text in dimension, even if custom does not show in "TextString."
                    AnnotationList.Add(Dim1.DimensionText)
                    InsertPoint = Dim1.TextPosition

                ElseIf TypeOf Ent Is MText Then

                    Dim MT As MText = Ent
                    AnnotationList.Add(MT.Text)
                    InsertPoint = MT.Location

                ElseIf TypeOf Ent Is DBText Then

                    Dim DBT As DBText = Ent
                    AnnotationList.Add(DBT.TextString)
                    InsertPoint = DBT.Position

                Else

                    ' Any other selected type is read through a late-bound MText property. A type
                    ' without that property throws here.
                    Dim MT As MText = CallByName(Ent, "MText", CallType.Get)
                    AnnotationList.Add(MT.Text)
                    InsertPoint = MT.Location

                End If

                ' Search for match.
                Dim Match As Boolean = False
                For Each Item In AnnotationList
                    ' The pattern is a regular expression, so "." matches any character and an
                    ' empty pattern matches every object. For example, "A.1" matches both "A-1"
                    ' and "AB1".
                    If System.Text.RegularExpressions.Regex.IsMatch(Item, DefaultPattern) Then
                        Match = True
                        Exit For
                    End If
                Next

                ' If found, connect with line.
                If Match Then

                    ' Define points as .NET points.
                    Dim BasePt As New Point3d(BasePoint.X, BasePoint.Y, BasePoint.Z)
                    Dim InsertPt As New Point3d(InsertPoint.X, InsertPoint.Y, InsertPoint.Z)

                    ' Create new line.
                    Dim Line1 As New Line(BasePt, InsertPt)
                    ' Gives the line the drawing's current layer, color and other defaults.
                    Line1.SetDatabaseDefaults(Dbs)
                    BlkTblRcd.AppendEntity(Line1)
                    DbxTrn.AddNewlyCreatedDBObject(Line1, True)

                End If

                ' One more.
                ProgressBump(ActEdt())

            Next

            ' End transaction.
            DbxTrn.Commit()

        End Using

        ' End progress.
        ProgressStop(ActEdt())

    End Sub

    ''' <summary>
    ''' Copies handle markers and text to the clipboard so the text can be edited elsewhere and
    ''' written back with HandlePaste.
    ''' </summary>
    Public Sub HandleCopy()
        ' DsAnnHanCpy:

        SetCommandHelp(ActEdt(), "")

        Dim ObjectIds As New ObjectIdCollection

        ' Select annotaton type.
        If AcdApp.PmtGetKeyWord("DS> Selection Method ", "All Normal", "Normal", False) = "All" Then

            ' Define types of annotation objects to copy.
            Dim FilterList As New List(Of String)(New String() {"BlockReference", "DBText", "MLeader", "MText", "Table"})

            ' Get all of these entities in the drawing and add to entity list.
            Dim Dbs As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
            Using DbxTrn = Dbs.TransactionManager.StartTransaction

                Dim BlkTbl As BlockTable = Dbs.BlockTableId.GetObject(OpenMode.ForRead)
                For Each TempId As ObjectId In BlkTbl
                    Dim TempRec As BlockTableRecord = DbxTrn.GetObject(TempId, OpenMode.ForRead)
                    ' Block records whose names start with "*D" hold dimension geometry, so
                    ' skipping them keeps text inside dimensions from being gathered from there as
                    ' well. Every other record is walked, layouts and block definitions alike, so
                    ' text inside block definitions is collected too.
                    If TempRec.Name.StartsWith("*D") = False Then
                        For Each ObjectId In TempRec
                            Dim TempEnt As Entity = DbxTrn.GetObject(ObjectId, OpenMode.ForRead)

                            ' Gather all dimension types on list.
                            If TempEnt.GetType.Name.ToUpper.Contains("DIMENSION") Then

                                ' Add dimension ids to list.
                                ObjectIds.Add(ObjectId)

                            ElseIf FilterList.Contains(TempEnt.GetType.Name) Then

                                ' Add some kinds of entities to list.
                                ObjectIds.Add(ObjectId)

                            End If
                        Next
                    End If
                Next

            End Using

        Else

            ' Define a filter to include only entities that can have handles inserted into them.
            Dim TV(0) As TypedValue
            TV.SetValue(New TypedValue(0, "ACAD_TABLE,DIMENSION,INSERT,MTEXT,TEXT,MULTILEADER"), 0)

            ' Set up objects to be processed within current drawing space.
            Dim Sf As SelectionFilter = New SelectionFilter(TV)

            ' Select objects.
            Dim PSR As PromptSelectionResult = ActEdt.GetSelection(Sf)
            If PSR.Status = PromptStatus.OK Then

                ObjectIds = New ObjectIdCollection(PSR.Value.GetObjectIds)

            End If

        End If

        ' Bail if no annotation objects to process.
        If ObjectIds.Count <= 0 Then Exit Sub

        ' Process each annotation object.
        Dim AnnotationList As New List(Of String)
        Using DbxTrn = ActDbs.TransactionManager.StartTransaction

            For Each ObjectId As ObjectId In ObjectIds

                Dim Ent As Entity = DbxTrn.GetObject(ObjectId, OpenMode.ForRead, False)
                ' The exact type name is tested rather than TypeOf because Table derives from
                ' BlockReference. This keeps tables for their own branch below.
                If Ent.GetType.Name = "BlockReference" Then
                    Dim BlkRef As BlockReference = Ent
                    If BlkRef.AttributeCollection.Count > 0 Then
                        For Each RefId As ObjectId In BlkRef.AttributeCollection
                            Dim AttRef As AttributeReference = RefId.GetObject(OpenMode.ForWrite)
                            If IsValid(AttRef.TextString.Trim) Then
                                ' Each object writes a marker line holding its handle value in
                                ' decimal between asterisks, then a line with its text. For
                                ' example, handle value 419 gives "*419*". HandlePaste reads this
                                ' exact layout back, so the two must change together.
                                AnnotationList.Add("*" & AttRef.Handle.Value & "*")
                                AnnotationList.Add(AttRef.TextString)
                            End If
                        Next
                    End If

                ElseIf TypeOf Ent Is Dimension Then

                    Dim Dim1 As Dimension = Ent
                    Dim Stmp As String = Dim1.DimensionText
                    ' An empty override, or one that contains the "<>" measured-value placeholder,
                    ' shows the measurement. Only fixed override text is copied.
                    If IsValid(Stmp) AndAlso Not Stmp.Contains("<>") Then
                        AnnotationList.Add("*" & Dim1.Handle.Value & "*")
                        AnnotationList.Add(Dim1.DimensionText)
                    End If

                ElseIf TypeOf Ent Is MText Then

                    Dim MT As MText = Ent
                    AnnotationList.Add("*" & MT.Handle.Value & "*")
                    AnnotationList.Add(MT.Text)

                ElseIf TypeOf Ent Is Table Then

                    Dim Tbl As Table = Ent
                    Dim TextVar As String = ""
                    For Row As Long = 0 To Tbl.Rows.Count - 1
                        Dim Temp As String = ""
                        For Col As Long = 0 To Tbl.Columns.Count - 1
                            ' Cells are separated by " | " and rows by CR LF. HandlePaste splits
                            ' tables on the same marks, so a change here needs the same change
                            ' there.
                            If Col > 0 AndAlso Col < Tbl.Columns.Count Then
                                Temp &= " | "
                            End If
                            Temp &= Tbl.Cells(Row, Col).GetTextString(FormatOption.FormatOptionNone)
                        Next
                        TextVar &= IIf(Row > 0, vbCrLf, "") & Temp
                    Next
                    AnnotationList.Add("*" & Tbl.Handle.Value & "*")
                    AnnotationList.Add(TextVar)

                ElseIf TypeOf Ent Is DBText Then

                    Dim DBT As DBText = Ent
                    AnnotationList.Add("*" & DBT.Handle.Value & "*")
                    AnnotationList.Add(DBT.TextString)

                Else

                    Dim MT As MText = CallByName(Ent, "MText", CallType.Get)
                    AnnotationList.Add("*" & Ent.Handle.Value & "*")
                    AnnotationList.Add(MT.Text)

                End If

            Next

            ' Close transaction.
            DbxTrn.Commit()

        End Using

        ' Copy converted list to clipboard.
        My.Computer.Clipboard.Clear()
        ' With nothing collected, the clipboard stays cleared.
        If AnnotationList.Count > 0 Then

            ' Assemble one-column list.  Must have either <cr> or <lf> alone to
            ' separate entries to force Excel to paste with one entry per cell.
            Dim TempStrings As New System.Text.StringBuilder(10000)
            ' Every entry ends with CR LF. HandlePaste drops LF and
            ' splits on CR, so a multi-line entry comes back as several lines gathered under the
            ' marker before it.
            For Each Line In AnnotationList
                TempStrings.Append(Line & vbCrLf)
            Next

            ' Convert to string.
            Dim TempString = TempStrings.ToString

            ' Copy one column Excel file to clipboard.
            My.Computer.Clipboard.SetText(TempString)

        End If

        ' Display number of entries copied.
        EchoString(ActEdt(), "DS> (" & AnnotationList.Count.ToString & ") Annotation Objects Copied to Clipboard", True)

    End Sub

    ''' <summary>
    ''' Writes clipboard text back into the objects named by the handle markers. Unknown handles are
    ''' counted as errors instead of stopping the paste.
    ''' </summary>
    Public Sub HandlePaste()
        ' DsAnnHanPst:

        SetCommandHelp(ActEdt(), "")

        ' Get annotation from clipboard.
        If Not My.Computer.Clipboard.ContainsText Then
            MsgBox("Clipboard Does Not Contain Text", MsgBoxStyle.Exclamation, "HandleTrans")
            Exit Sub
        End If

        Dim TempString = My.Computer.Clipboard.GetText
        ' LF is dropped and CR splits, so lines may end in CR LF or CR alone. A line ending in LF
        ' alone runs into the next one. For example, "*419*" CR LF "AB" becomes the two entries
        ' "*419*" and "AB". The break ending the last entry adds no blank line to its text.
        Dim TempStrings = TempString.Replace(vbLf, "").TrimEnd(CChar(vbCr))
        Dim TextStream As New List(Of String)(TempStrings.Split(CChar(vbCr)))

        ' Convert clipboard data (which may be multi-line MText) to a list of strings.
        Dim CurrentHandle As Integer = 0
        Dim CurrentString As String = ""
        Dim TextList As New Dictionary(Of Integer, String)
        ' A line that is a number between asterisks is always taken as a handle marker, never
        ' as text. Lines before the first marker are ignored because CurrentHandle is still 0.
        For Each Text As String In TextStream

            ' See if this is a handle.
            If Text.Length > 1 AndAlso Text.StartsWith("*") AndAlso Text.EndsWith("*") AndAlso IsNumeric(Text.Substring(1, Text.Length - 2)) Then

                ' Store text collected for previous handle.
                If CurrentHandle > 0 AndAlso IsValid(CurrentString) Then
                    ' A handle whose collected text is blank is skipped here. The last handle is
                    ' added below even when its text is blank. A handle listed twice makes
                    ' Dictionary.Add throw.
                    TextList.Add(CurrentHandle, CurrentString)
                    CurrentString = ""
                End If

                ' Set new handle as incoming.
                CurrentHandle = CInt(Text.Substring(1, Text.Length - 2))

            Else

                ' Accumulate MText.
                CurrentString &= IIf(IsValid(CurrentString), vbCrLf, "")
                CurrentString &= Text

            End If

        Next

        ' Add last text.
        If CurrentHandle > 0 Then
            TextList.Add(CurrentHandle, CurrentString)
        End If

        ' Init error counting.
        Dim Errors As Integer = 0

        ' Replace text in annotation objects.
        Dim Dbs As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
        Using DbxTrn = Dbs.TransactionManager.StartTransaction

            ' Each handle is tried on its own, so one failure does not stop the rest. The commit
            ' below keeps every object that was changed.
            For Each KVP As KeyValuePair(Of Integer, String) In TextList

                Dim HandleValue As Long = KVP.Key
                Dim Value = KVP.Value

                ' Process handles in clipboard which may or may not exist in the current drawing.
                Try

                    ' Get annotation object and make sure it has the right properties.
                    Dim Handle2 As Handle = New Handle(HandleValue)
                    ' A handle that is not in this drawing, or that names an erased object, raises
                    ' an AutoCAD exception, which is counted below.
                    Dim ObjectId = Dbs.GetObjectId(False, Handle2, 0)

                    ' Process specific types of annotation.
                    Dim Ent As Entity = DbxTrn.GetObject(ObjectId, OpenMode.ForWrite, False)
                    ' AttributeReference derives from DBText, so this test must stay ahead of the
                    ' DBText branch, which would also match attributes.
                    If TypeOf Ent Is AttributeReference Then

                        Dim Ref As AttributeReference = Ent
                        Ref.TextString = Value

                    ElseIf TypeOf Ent Is Dimension Then

                        Dim Dim1 As Dimension = Ent
                        Dim1.DimensionText = Value

                    ElseIf TypeOf Ent Is MText Then

                        Dim MT As MText = Ent
                        ' MText marks paragraph breaks with \P, so the CR LF pairs rebuilt from
                        ' the clipboard are turned back into that code.
                        MT.Contents = Value.Replace(vbCrLf, "\P")

                    ElseIf TypeOf Ent Is Table Then

                        Dim Tbl As Table = Ent
                        Dim RowCount As Integer = Tbl.Rows.Count
                        Dim ColCount As Integer = Tbl.Columns.Count
                        ' Value needs one line per table row, and each line needs at least as many
                        ' " | "-separated cells as the table has columns, as HandleCopy writes
                        ' them.
                        Dim StringCells = New List(Of String)(Value.Replace(vbLf, "").Split(CChar(vbCr)))
                        For Row As Integer = 0 To RowCount - 1
                            Dim StringColumns As String = StringCells(Row)
                            Dim StringStream = StringColumns.Replace(" | ", "|")
                            Dim StringList = New List(Of String)(StringStream.Split(CChar("|")))
                            For Col As Integer = 0 To ColCount - 1
                                Tbl.Cells(Row, Col).TextString = StringList(Col)
                            Next
                        Next

                    ElseIf TypeOf Ent Is DBText Then

                        Using DBT As DBText = Ent
                            DBT.TextString = Value
                        End Using

                    Else

                        Using MT As MText = CallByName(Ent, "MText", CallType.Get)
                            MT.Contents = Value
                            CallByName(Ent, "MText", CallType.Let, MT)
                        End Using

                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception

                    ' If something unexpected occured, just skip and count.
                    Errors += 1

                End Try

            Next

            ' End transaction.
            DbxTrn.Commit()

        End Using

        ' Report programs errors.
        EchoString(ActEdt(), "DS> (" & Errors.ToString & ") Errors Occurred During Paste !!!", True)

    End Sub

    ''' <summary>
    ''' Makes numbered copies of a numeric MText, one per drag, until a drag is cancelled.
    ''' </summary>
    Public Sub IncrementCopy()
        ' DsAnnIncCpy:  Duplicates incremental annotation with incrementing.

        SetCommandHelp(ActEdt(), "")

        ' Define default program attributes.
        Dim UseKey As String = "AnnIncCpy"

        ' Get default values in case user escapes.
        Dim PreString As String = RegGetValue("ToolPac", UseKey, "PreStr", "")
        Dim SufString As String = RegGetValue("ToolPac", UseKey, "SufStr", "")
        ' The increment is a whole number, and the number taken from the picked text is converted
        ' with ToInteger.
        Dim IncrementalValue As Integer = RegGetValue("ToolPac", UseKey, "IncVal", 1)

        EchoString(ActEdt(), String.Format("DS> Prefix:[{0}], Suffix:[{1}], Increment:[{2}]", PreString, SufString, IncrementalValue), True)

        ' Show user selections.
        Dim EntityOptions As New PromptEntityOptions(vbCrLf & "DS> Select Numeric Annotation:")
        EntityOptions.SetRejectMessage(vbCrLf & "Select only Mtext objects !!!")
        ' True admits MText objects only, not classes derived from it.
        EntityOptions.AddAllowedClass(GetType(MText), True)
        EntityOptions.AllowNone = False
        EntityOptions.Keywords.Add("Prefix")
        EntityOptions.Keywords.Add("Suffix")
        EntityOptions.Keywords.Add("Increment")

        ' Get annotation text.
        Dim PickResult As PromptEntityResult = ActEdt.GetEntity(EntityOptions)

        ' Act on keywords.
        If PickResult.Status = PromptStatus.Keyword Then

            ' Get user selection.
            Dim Answer As String = PickResult.StringResult

            ' Only one prompt is shown. After a keyword the setting is stored and the command
            ' ends, so it must be run again to make copies.
            Select Case Answer

                Case = "Prefix"

                    ' Get new prefix.
                    Dim PreOptions = New PromptStringOptions(vbCrLf & "DS> Prefix (Enter for none):")
                    Dim PreResult As PromptResult = ActEdt.GetString(PreOptions)
                    If PreResult.Status = PromptStatus.OK Then
                        PreString = PreResult.StringResult

                        ' Save default prefix string.
                        RegPutValue("ToolPac", UseKey, "PreStr", PreString)
                    End If

                Case = "Suffix"

                    ' Get new suffix.
                    Dim SufOptions = New PromptStringOptions(vbCrLf & "DS> Suffix (Enter for none):")
                    Dim SufResult As PromptResult = ActEdt.GetString(SufOptions)
                    If SufResult.Status = PromptStatus.OK Then
                        SufString = SufResult.StringResult

                        ' Save default suffix string.
                        RegPutValue("ToolPac", UseKey, "SufStr", SufString)
                    End If

                Case = "Increment"

                    Dim IncOptions As New PromptIntegerOptions(vbCrLf & "DS> Increment:")
                    IncOptions.DefaultValue = IncrementalValue
                    Dim IncResult As PromptIntegerResult = ActEdt.GetInteger(IncOptions)
                    If IncResult.Status = PromptStatus.OK Then

                        IncrementalValue = IncResult.Value
                        RegPutValue("ToolPac", UseKey, "IncVal", IncrementalValue)
                    End If

                Case Else

            End Select

        ElseIf PickResult.Status = PromptStatus.OK Then

            ' Copy result to new location.
            Dim TempInt As Integer = IncrementalValue

            Dim NavMode As Boolean = False
            ' Each pass commits its own transaction, so copies already placed stay when a later
            ' drag is cancelled. The copy whose drag was cancelled is erased before that commit.
            While NavMode = False

                ' Process one copy.
                Using CopyTrans = ActDbs.TransactionManager.StartTransaction

                    ' Get numeric value.
                    Dim Current As MText = PickResult.ObjectId.GetObject(OpenMode.ForRead)

                    ' See if number.
                    If IsNumeric(Current.Text) Then

                        ' Duplicate MText object.
                        Dim Dupl As MText = Current.Clone

                        ' Set text to incremented value with prefix and suffix.
                        Dim TempString = PreString & GenInteger.Add(ToInteger(Current.Text), TempInt).ToString & SufString
                        ' Only the displayed text is replaced inside Contents, so the formatting
                        ' codes around it carry over to the copy. IsNumeric is tested on the
                        ' original's displayed text, so an original carrying a prefix or suffix
                        ' ends the command without copying.
                        Dupl.Contents = Current.Contents.Replace(Current.Text, TempString)

                        ' Add object to database.
                        ActSpc().AppendEntity(Dupl)
                        CopyTrans.AddNewlyCreatedDBObject(Dupl, True)

                        ' Select cloned object.
                        Dim SelSet As Autodesk.AutoCAD.EditorInput.SelectionSet = Autodesk.AutoCAD.EditorInput.SelectionSet.FromObjectIds(SupExtObjectId.ToArray(Dupl.ObjectId))

                        ' Move object.
                        If DragMove(ActEdt, SelSet, PickResult.PickedPoint) Then

                            ' Increment for next possible copy.
                            TempInt += IncrementalValue

                        Else

                            ' Quit program if aborted dragging.
                            Dupl.Erase()
                            NavMode = True
                        End If

                    Else

                        ' Quit program if text is not a number.
                        NavMode = True

                    End If

                    ' End transaction.
                    CopyTrans.Commit()

                End Using

            End While

        End If

    End Sub

    ''' <summary>
    ''' Converts every space-separated word that IsNumeric accepts. Words it rejects are left as
    ''' they were.
    ''' </summary>
    Public Sub NumericConv()
        ' DsAnnNumCnv:  convert between numeric types.

        SetCommandHelp(ActEdt(), "")

        ' Get text.
        Dim AnnotationList As List(Of ObjectId) = SelectAnnotation()
        If AnnotationList.Count <= 0 Then Exit Sub

        ' Get user selections.
        Dim OptionList As New List(Of String) From {
            "Decimal to Fractional",
            "Decimal Inches to Architectural",
            "Decimal Feet to Architectural",
            "Fractional to Decimal",
            "Architectural to Decimal Inches",
            "Architectural to Decimal Feet"
        }

        ' Allow selection.
        Dim PickResult As PromptIntegerResult = ListSelect(ActEdt, OptionList, "Enter Choice")
        If PickResult.Status <> PromptStatus.OK Then Exit Sub

        ' Get number of places.
        Dim Places As Integer = CInt(Core.Application.GetSystemVariable("LUPREC"))

        ' Process text.
        Using NumTrans As Transaction = ActDbs.TransactionManager.StartTransaction

            ' Process text.
            For Each ObjectId In AnnotationList

                ' Process each piece of text.
                Dim Ent As Autodesk.AutoCAD.DatabaseServices.Entity = NumTrans.GetObject(ObjectId, OpenMode.ForWrite)
                Dim Stext = GetText(Ent, True)

                ' Split in to words.
                Dim ValueClouds As New List(Of String)(Stext.Split(CChar(" ")))

                ' Process value clouds for possible conversions.
                For j = 0 To ValueClouds.Count - 1

                    Dim ValueCloud = ValueClouds(j)
                    If IsNumeric(ValueCloud) Then

                        ' Convert number.
                        Dim Stmp As String = ValueCloud
                        ' The case numbers follow the order of OptionList from 1, so reordering
                        ' the list changes which conversion runs.
                        Select Case PickResult.Value
                            Case = 1 : Stmp = Autodesk.AutoCAD.Runtime.Converter.DistanceToString(Autodesk.AutoCAD.Runtime.Converter.StringToDistance(ValueCloud, DistanceUnitFormat.Decimal), DistanceUnitFormat.Fractional, Places)
                            Case = 2 : Stmp = Autodesk.AutoCAD.Runtime.Converter.DistanceToString(Autodesk.AutoCAD.Runtime.Converter.StringToDistance(ValueCloud, DistanceUnitFormat.Decimal), DistanceUnitFormat.Architectural, Places)
                            ' Feet become inches before formatting. For example, 3.5 becomes 42,
                            ' which shows in architectural units as 3'-6".
                            Case = 3 : Stmp = Autodesk.AutoCAD.Runtime.Converter.DistanceToString(Autodesk.AutoCAD.Runtime.Converter.StringToDistance(ValueCloud, DistanceUnitFormat.Decimal) * 12, DistanceUnitFormat.Architectural, Places)
                            Case = 4 : Stmp = Autodesk.AutoCAD.Runtime.Converter.DistanceToString(Autodesk.AutoCAD.Runtime.Converter.StringToDistance(ValueCloud, DistanceUnitFormat.Fractional), DistanceUnitFormat.Decimal, Places)
                            Case = 5 : Stmp = Autodesk.AutoCAD.Runtime.Converter.DistanceToString(Autodesk.AutoCAD.Runtime.Converter.StringToDistance(ValueCloud, DistanceUnitFormat.Architectural), DistanceUnitFormat.Decimal, Places)
                            ' Inches become feet after parsing, so 42 turns into 3.5 before it is
                            ' formatted as a decimal.
                            Case = 6 : Stmp = Autodesk.AutoCAD.Runtime.Converter.DistanceToString(Autodesk.AutoCAD.Runtime.Converter.StringToDistance(ValueCloud, DistanceUnitFormat.Architectural) / 12, DistanceUnitFormat.Decimal, Places)
                            Case Else
                        End Select

                        ValueClouds(j) = Stmp

                    End If
                Next

                ' Return to annotation object.
                SetText(Ent, Joined(ValueClouds, " "))

            Next

            ' End transaction.
            NumTrans.Commit()

        End Using

    End Sub

    ''' <summary>
    ''' Reformats numbers to a fixed count of places. A trailing ' or " is set aside and put back.
    ''' </summary>
    Public Sub NumericDec()
        ' DsAnnNumDec:  sets number of decimal points displayed.

        SetCommandHelp(ActEdt(), "")

        ' Get text.
        Dim AnnotationList As List(Of ObjectId) = SelectAnnotation()
        If AnnotationList.Count <= 0 Then Exit Sub

        ' Get user selections.
        Dim DecOptions = New PromptIntegerOptions(vbCrLf & "DS> Number of Decimal Places:")
        DecOptions.DefaultValue = CInt(Core.Application.GetSystemVariable("LUPREC"))
        Dim DecResult = ActEdt.GetInteger(DecOptions)
        If DecResult.Status <> PromptStatus.OK Then Exit Sub

        ' Get user selections.
        Dim PickOpt = New PromptKeywordOptions(vbCrLf & "DS> Require Decimal Point:")
        PickOpt.Keywords.Add("Yes")
        PickOpt.Keywords.Add("No")
        PickOpt.Keywords.Default = "Yes"
        Dim PickRes As PromptResult = ActEdt.GetKeywords(PickOpt)
        ' Enter takes the default "Yes". A Keyword status is accepted as well.
        If PickRes.Status <> PromptStatus.OK And PickRes.Status <> PromptStatus.Keyword Then Exit Sub

        ' Use information.
        Dim ApostropheDelimiters As New List(Of String) From {
            "'",
            """"
            }
        Dim ForcedDecimal As Boolean = IIf(PickRes.StringResult = "Yes", True, False)

        ' Process text.
        Using NumTrans As Transaction = ActDbs.TransactionManager.StartTransaction

            ' Process text.
            For Each ObjectId In AnnotationList

                ' Process each piece of text.
                Dim Ent As Autodesk.AutoCAD.DatabaseServices.Entity = NumTrans.GetObject(ObjectId, OpenMode.ForWrite)
                Dim Stext = GetText(Ent, True)

                ' Split in to words.
                Dim ValueClouds As New List(Of String)(Stext.Split(CChar(" ")))

                ' Process value clouds for possible conversions.
                For j = 0 To ValueClouds.Count - 1

                    ' Collect valuecloud terminator.
                    Dim Terminator As String = ""
                    Dim ValueCloud = ValueClouds(j)
                    For Each ApostropheDelimiter In ApostropheDelimiters
                        ' Only one trailing mark is removed. For example, 12.5' becomes 12.5 for
                        ' parsing and 12.50' after formatting with two places.
                        If ValueCloud.EndsWith(ApostropheDelimiter) Then
                            ValueCloud = ValueCloud.Substring(0, ValueCloud.Length - 1)
                            Terminator = ApostropheDelimiter
                            Exit For
                        End If
                    Next

                    ' Convert number.
                    If IsNumeric(ValueCloud) Then

                        ' Process number only if decimal forced.
                        Dim Proceed As Boolean = True
                        ' With "Yes", whole numbers such as 12 stay as they are, and only numbers
                        ' that already contain "." are reformatted.
                        If ForcedDecimal And Not ValueCloud.Contains(".") Then Proceed = False
                        If Proceed Then

                            Dim TempNumber As Double = ToDouble(ValueCloud)
                            ' "N" follows the current culture and inserts group separators. For
                            ' example, 1234.5 with 2 places gives "1,234.50" in an English
                            ' culture.
                            ValueCloud = TempNumber.ToString("N" & DecResult.Value)
                            ValueClouds(j) = ValueCloud & Terminator

                        End If
                    End If
                Next

                ' Return to annotation object.
                SetText(Ent, Joined(ValueClouds, " "))

            Next

            ' End transaction.
            NumTrans.Commit()

        End Using

    End Sub

    ''' <summary>
    ''' Reports count, sum, average, minimum and maximum of the numeric words across the selection,
    ''' then copies one of them to the clipboard.
    ''' </summary>
    Public Sub NumericEval()
        ' DsAnnNumEva:

        SetCommandHelp(ActEdt(), "")

        ' Define variables.
        Dim UseKey As String = "AnnNumEva"

        ' Select text.
        Dim AnnotationList As List(Of ObjectId) = SelectAnnotation()
        If AnnotationList.Count <= 0 Then Exit Sub

        ' Process and accumulate results.
        Dim Count As Integer = 0
        Dim Sum As Double = 0
        ' Min and Max start at the opposite extremes so the first number sets both. With no
        ' numbers at all, they stay at those extremes and the average is 0/0, shown as NaN.
        Dim Min As Double = Double.MaxValue
        Dim Max As Double = Double.MinValue
        Using EvaTrans = ActDbs.TransactionManager.StartTransaction
            For Each ObjectId In AnnotationList
                Dim TempText = GetText(EvaTrans.GetObject(ObjectId, OpenMode.ForWrite), True)
                ' Example: the words "2 4 x 9" give Cnt 3, Sum 15, Avg 5, Min 2, mAx 9.
                Dim TempList As New List(Of String)(TempText.Split(" "))
                For Each SingleString In TempList
                    If IsNumeric(SingleString) Then
                        Dim Value = ToDouble(SingleString)
                        Min = Math.Min(Min, Value)
                        Max = Math.Max(Max, Value)
                        Sum += Value
                        Count += 1
                    End If
                Next
            Next
            EvaTrans.Commit()
        End Using

        ' Display results.
        EchoString(ActEdt, String.Format("DS> Cnt:[{0}], Sum:[{1}], Avg:[{2}], Min:[{3}], mAx:[{4}]", Count, Sum, Sum / Count, Min, Max), True)

        ' Ask for averaging, maximum, minimum, etc.
        Dim PickOpt = New PromptKeywordOptions(vbCrLf & "DS> Field to Copy:")
        ' The capital letter in each keyword is its shortcut. "mAx" puts the capital on A so it
        ' does not clash with "Min". The Select Case below matches these exact spellings.
        PickOpt.Keywords.Add("Cnt")
        PickOpt.Keywords.Add("Sum")
        PickOpt.Keywords.Add("Avg")
        PickOpt.Keywords.Add("Min")
        PickOpt.Keywords.Add("mAx")
        PickOpt.Keywords.Default = RegGetValue("ToolPac", UseKey, "ClpFld", "Sum")
        Dim PickRes = ActEdt.GetKeywords(PickOpt)
        If PickRes.Status <> PromptStatus.OK Then Exit Sub

        ' Copy result to clipboard.
        System.Windows.Forms.Clipboard.Clear()
        ' The field is saved before copying so it becomes the default next time.
        RegPutValue("ToolPac", UseKey, "ClpFld", PickRes.StringResult)
        Select Case PickRes.StringResult
            Case = "Cnt" : System.Windows.Forms.Clipboard.SetText(Count.ToString)
            Case = "Sum" : System.Windows.Forms.Clipboard.SetText(Sum.ToString)
            Case = "Avg" : System.Windows.Forms.Clipboard.SetText(Format(Sum / Count))
            Case = "Min" : System.Windows.Forms.Clipboard.SetText(Min.ToString)
            Case = "mAx" : System.Windows.Forms.Clipboard.SetText(Max.ToString)
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Applies one operator and value to the numeric part of each word and writes the result with a
    ''' fixed number of decimals.
    ''' </summary>
    Public Sub NumericFactor()
        ' DsAnnNumFac:

        SetCommandHelp(ActEdt(), "")

        ' Select text.
        Dim AnnotationList As List(Of ObjectId) = SelectAnnotation()
        If AnnotationList.Count <= 0 Then Exit Sub

        ' Define factor operator selections.
        Dim PickOpt = New PromptKeywordOptions(vbCrLf & "DS> Operator:")
        PickOpt.Keywords.Add("+")
        PickOpt.Keywords.Add("-")
        PickOpt.Keywords.Add("*")
        PickOpt.Keywords.Add("/")
        PickOpt.Keywords.Default = RegGetValue("ToolPac", "AnnNumFac", "FacOpt", "+")
        Dim PickRes As PromptResult = ActEdt.GetKeywords(PickOpt)
        If PickRes.Status <> PromptStatus.OK Then Exit Sub

        ' Get factor value.
        Dim FacOptions = New PromptDoubleOptions(vbCrLf & "DS> Value:")
        ' Zero and negative values are refused, so "/" never divides by zero and a decrease is
        ' entered with "-" rather than with a negative value.
        FacOptions.AllowZero = False
        FacOptions.AllowNegative = False
        FacOptions.AllowNone = True
        FacOptions.DefaultValue = RegGetValue("ToolPac", "AnnNumFac", "FacVal", 1.0)
        Dim FacResult As PromptDoubleResult = ActEdt.GetDouble(FacOptions)
        If FacResult.Status <> PromptStatus.OK Then Exit Sub

        ' Get number of decimals.
        Dim DecOptions = New PromptIntegerOptions(vbCrLf & "DS> Decimals:")
        DecOptions.DefaultValue = CInt(Core.Application.GetSystemVariable("LUPREC"))
        Dim DecResult = ActEdt.GetInteger(DecOptions)
        If DecResult.Status <> PromptStatus.OK Then Exit Sub

        ' Save defaults.
        RegPutValue("ToolPac", "AnnNumFac", "FacOpt", PickRes.StringResult)
        RegPutValue("ToolPac", "AnnNumFac", "FacVal", FacResult.Value)

        ' Process annotation objects.
        Using FacTrans = ActDbs.TransactionManager.StartTransaction
            For Each ObjectId In AnnotationList

                ' Get text from annotation object.
                Dim Ent As Entity = FacTrans.GetObject(ObjectId, OpenMode.ForWrite)
                Dim TempText = GetText(Ent, True)

                ' Break into list of words.
                Dim TempList As New List(Of String)(TempText.Split(" "))

                ' Search for a number in list of words.
                For n = 0 To TempList.Count - 1

                    ' See if value can be converted to number.
                    Dim TempWord As String = TempList(n)
                    Dim TempNumberText As String = Numbers(TempWord)
                    If IsValid(TempNumberText) Then

                        ' Convert string to double.
                        Dim TempNumber As Double = ToDouble(TempNumberText)
                        Dim Result As Double = TempNumber

                        ' Process operation.
                        Select Case PickRes.StringResult
                            Case = "+" : Result = TempNumber + FacResult.Value
                            Case = "-" : Result = TempNumber - FacResult.Value
                            Case = "*" : Result = TempNumber * FacResult.Value
                            Case = "/" : Result = TempNumber / FacResult.Value
                            Case Else
                        End Select

                        ' Return result to word.
                        Dim Stmp = TempWord.Replace(TempNumberText, Result.ToString("F" & DecResult.Value))
                        TempList(n) = Stmp

                    End If
                Next

                ' Return to annotation object.
                SetText(Ent, Joined(TempList, " "))

            Next

            ' End transaction.
            FacTrans.Commit()

        End Using

    End Sub

    ''' <summary>
    ''' Speaks the text of one picked object.
    ''' </summary>
    Public Sub ReadAloud()
        ' DsAnnReaAlo:  Reads annotation text aloud.

        SetCommandHelp(ActEdt(), "")

        ' Select entity to read.
        Dim PickOpt As New PromptNestedEntityOptions(vbCrLf & "Select Annotation Object:")
        ' A nested pick reaches an entity inside a block, such as an attribute or text in a block
        ' definition.
        Dim PickRes As PromptNestedEntityResult = ActEdt.GetNestedEntity(PickOpt)
        If PickRes.Status = PromptStatus.OK Then

            ' Get text in entity.
            Using ReadTrans = Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction

                ' Get text in annotation object selected.
                Dim Text = GetText(ReadTrans.GetObject(PickRes.ObjectId, OpenMode.ForRead, False, True), True)

                If (Text IsNot Nothing) And IsValid(Text) Then

                    ' Read text.
                    Dim Speaker As New SpeechSynthesizer
                    If Speaker.State = SynthesizerState.Ready Then
                        ' Rate 0 is normal speed on the -10 to 10 scale, and a volume of 100 is
                        ' the top of the 0 to 100 scale.
                        Speaker.Rate = 0
                        Speaker.Volume = 100
                        ' SpeakAsync returns at once and speech continues after the command ends.
                        ' DoEvents below lets pending messages run.
                        Speaker.SpeakAsync(Text)
                    End If

                Else

                    ' Error message if text not found.
                    EchoString(ActEdt(), "DS> Select object does not appear to be an annotation!", True)

                End If

            End Using

        End If

        ' Process pending events.
        GenSystem.DoEvents()

    End Sub

    ''' <summary>
    ''' Turns each selected object by the same angle about its own anchor.
    ''' </summary>
    Public Sub RotateAtIns()
        ' DsAnnRotIns:  rotates a group of texts about their insertion points.

        SetCommandHelp(ActEdt(), "")

        ' Filter for blocks and attributes.
        Dim FilterList(0) As TypedValue
        Dim FilterString = "DIMENSION,INSERT,MTEXT,TEXT,MULTILEADER"
        FilterList.SetValue(New TypedValue(0, FilterString), 0)

        ' Selection filter.
        Dim SelFilter As SelectionFilter = New SelectionFilter(FilterList)

        ' Get text.
        Dim AnnotationList As PromptSelectionResult = ActEdt.GetSelection(SelFilter)
        If AnnotationList.Status <> PromptStatus.OK Then Exit Sub

        ' Select angle to rotate all selected annotation.
        Dim PickOpt As New PromptAngleOptions(vbCrLf & "DS> Angle to Rotate:")
        PickOpt.AllowArbitraryInput = True
        PickOpt.AllowZero = False
        PickOpt.AllowNone = False
        ' False measures the angle from the X axis instead of from ANGBASE.
        PickOpt.UseAngleBase = False
        Dim PickRes As PromptDoubleResult = ActEdt.GetAngle(PickOpt)
        If PickRes.Status <> PromptStatus.OK Then Exit Sub

        ' Process annotation.
        Using AnnoTrans = ActDbs.TransactionManager.StartTransaction

            ' Process text.
            For Each AnnoId In AnnotationList.Value.GetObjectIds

                ' Rotate each type of annotation about its own position.
                Dim ObjectType As String = AnnoId.ObjectClass.Name
                ' Matching is on exact runtime class names. A class whose name is not listed here
                ' goes to Case Else and is left unchanged.
                Select Case ObjectType

                    Case = "AcDbBlockReference"

                        Dim Blk As BlockReference = AnnoId.GetObject(OpenMode.ForWrite)
                        If Blk.AttributeCollection.Count > 0 Then
                            For Each RefId As ObjectId In Blk.AttributeCollection
                                Dim AttRef As AttributeReference = RefId.GetObject(OpenMode.ForWrite)
                                ' Only the attributes turn, each about its own position. The block
                                ' itself keeps its rotation.
                                AttRef.TransformBy(Matrix3d.Rotation(PickRes.Value, New Vector3d(0, 0, 1), AttRef.Position))
                            Next
                        End If

                    Case "AcDbAlignedDimension", "AcDbRotatedDimension", "AcDbArcDimension", "AcDbDiametricDimension", "AcDbRadialDimension",
                         "AcDbRadialDimensionLarge", "AcDb2LineAngularDimension", "AcDb3PointAngularDimension", "AcDbOrdinateDimension"

                        Dim DimMText As MText = SupExtDimension.Mtext(AnnoId.GetObject(OpenMode.ForWrite))
                        ' The turn is always about the world Z axis through the object's own
                        ' anchor, so positions do not move.
                        DimMText.TransformBy(Matrix3d.Rotation(PickRes.Value, New Vector3d(0, 0, 1), DimMText.Location))

                    Case = "AcDbMLeader"

                        Dim OneLead = CType(AnnoId.GetObject(OpenMode.ForWrite), MLeader)
                        Dim MT As MText = OneLead.MText
                        MT.TransformBy(Matrix3d.Rotation(PickRes.Value, New Vector3d(0, 0, 1), MT.Location))
                        OneLead.MText = MT

                    Case = "AcDbMText"

                        Dim OneMText As MText = AnnoId.GetObject(OpenMode.ForWrite)
                        OneMText.TransformBy(Matrix3d.Rotation(PickRes.Value, New Vector3d(0, 0, 1), OneMText.Location))

                    Case = "AcDbText"

                        Dim OneText As DBText = AnnoId.GetObject(OpenMode.ForWrite)
                        OneText.TransformBy(Matrix3d.Rotation(PickRes.Value, New Vector3d(0, 0, 1), OneText.Position))

                    Case Else

                End Select

            Next

            ' Close transaction.
            AnnoTrans.Commit()

        End Using

    End Sub

    ''' <summary>
    ''' Replaces an embedded font code in dimension or MText text with a text style named after that
    ''' font.
    ''' </summary>
    Public Sub StyleDisEmbed()
        ' DsAnnStyDis:  remove font embedding and force a matching
        ' text style only if font is embedded.

        SetCommandHelp(ActEdt(), "")

        ' Init.
        Dim TypeList As New List(Of Autodesk.AutoCAD.DatabaseServices.TypedValue)
        TypeList.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(0, "DIMENSION,MTEXT"))

        ' Prompt.
        ActEdt.WriteMessage(vbLf & "DS> Select Dimensions or Mtext ...")

        ' Create a selection set for recording results.
        Dim SelectionFilter As New Autodesk.AutoCAD.EditorInput.SelectionFilter(TypeList.ToArray)
        Dim SelectionResult As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = ActEdt.GetSelection(SelectionFilter)
        If SelectionResult.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then Exit Sub

        ' Process objects selected.
        Using SigTrans = ActDbs.TransactionManager.StartTransaction

            ' Get current database.
            Dim Dbs As Database = ActDbs()

            ' Get dictionary of styles.
            Dim Styles = StyleDictionary(Dbs, False)

            ' Change each dimension to match.
            For Each ObjectId In SelectionResult.Value.GetObjectIds

                ' Get an object for processing.
                Dim Ent As Entity = SigTrans.GetObject(ObjectId, OpenMode.ForRead, False)
                Dim ActionMtext As MText = Nothing

                ' The selection filter admits only dimensions and MText, and these two branches
                ' cover those types.
                If TypeOf Ent Is Dimension Then
                    ActionMtext = SupExtDimension.Mtext(CType(Ent, Dimension))
                ElseIf TypeOf Ent Is MText Then
                    ActionMtext = CType(Ent, MText)
                End If

                ' Open mtext for writing.
                ActionMtext.UpgradeOpen()

                ' Check for embedded font.
                Dim Stat = GenStrings.Extract(ActionMtext.Contents, "\f", ";")
                ' Extract is given the MText font-code bounds \f and ;, as in "\fName|b1|i0;". The
                ' first piece is the font name, and b1 or i1 mark bold and italic. For example, a
                ' bold "Times New Roman" gives the style name TimesNewRomanBold.
                If IsValid(Stat) Then

                    ' Process embedded font.
                    Dim List As New List(Of String)(Stat.Split(CChar("|")))
                    Dim FontName = List(0)
                    Dim Bold As Boolean = List.Contains("b1")
                    Dim Italic As Boolean = List.Contains("i1")
                    Dim StyleName As String = FontName.Replace(" ", "")
                    If Bold Then StyleName &= "Bold"
                    If Italic Then StyleName &= "Italic"
                    If Not Styles.ContainsKey(StyleName) Then
                        Dbs = ActDbs()
                        Dim ObjId As ObjectId = StyleAdd(Dbs, StyleName, FontName, Bold, Italic)
                        ' New styles are keyed in upper case, and the lookup below uses the
                        ' upper-case name too.
                        Styles.Add(StyleName.ToUpper, ObjId)
                    End If

                    ' Erase embedded font and replace with new style.
                    ActionMtext.Contents = GenStrings.Remove(ActionMtext.Contents, "\f", ";", True)
                    ActionMtext.TextStyleId = Styles(StyleName.ToUpper)

                End If
            Next

            ' End transaction.
            SigTrans.Commit()

        End Using

    End Sub

    ''' <summary>
    ''' Fits the MText frame of each dimension or MText to its contents.
    ''' </summary>
    Public Sub SetMinSize()
        ' DsAnnMinSiz:  set width and height of mtext or dimension text to their actual size.

        SetCommandHelp(ActEdt(), "")

        ' Init.
        Dim TypeList As New List(Of Autodesk.AutoCAD.DatabaseServices.TypedValue)
        TypeList.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(0, "DIMENSION,MTEXT"))

        ' Prompt.
        ActEdt.WriteMessage(vbLf & "DS> Select Dimensions or Mtext ...")

        ' Create a selection set for recording results.
        Dim SelectionFilter As New Autodesk.AutoCAD.EditorInput.SelectionFilter(TypeList.ToArray)
        Dim SelectionResult As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = ActEdt.GetSelection(SelectionFilter)
        If SelectionResult.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then Exit Sub

        ' Get growth factor.
        Dim GrwOptions = New PromptDoubleOptions(vbCrLf & "DS> Scale Factor:")
        GrwOptions.DefaultValue = RegGetValue("ToolPac", "AnnMinSiz", "SclFac", 1.01)
        Dim GrwResult As PromptDoubleResult = ActEdt.GetDouble(GrwOptions)
        If GrwResult.Status <> PromptStatus.OK Then Exit Sub
        ' The factor is saved as the next default as soon as it is entered.
        RegPutValue("ToolPac", "AnnMinSiz", "SclFac", GrwResult.Value)

        ' Process object.
        Using ScaleTrans = ActDbs.TransactionManager.StartTransaction()

            For Each ObjectId In SelectionResult.Value.GetObjectIds

                ' Get mtext of object, then change width and height.
                Dim Ent As Entity = ScaleTrans.GetObject(ObjectId, OpenMode.ForRead, False)
                Dim TargetMtext As MText = Nothing

                If TypeOf Ent Is Dimension Then
                    TargetMtext = SupExtDimension.Mtext(CType(Ent, Dimension))
                ElseIf TypeOf Ent Is MText Then
                    TargetMtext = CType(Ent, MText)
                End If

                ' Open mtext for writing.
                TargetMtext.UpgradeOpen()

                ' Set width and height.
                TargetMtext.Width = TargetMtext.ActualWidth
                TargetMtext.Height = TargetMtext.ActualHeight

            Next

            ' Close transaction.
            ScaleTrans.Commit()

        End Using

    End Sub

    Public Sub ValueCase()
        ' DsAnnValCas:

        SetCommandHelp(ActEdt(), "")

        ' Select text.
        Dim AnnotationList As List(Of ObjectId) = SelectAnnotation()
        If AnnotationList.Count <= 0 Then Exit Sub

        ' Get selection.
        Dim PickOpt = New PromptKeywordOptions(vbCrLf & "DS> Change to:")
        PickOpt.Keywords.Add("Upper")
        PickOpt.Keywords.Add("Lower")
        PickOpt.Keywords.Add("Sentence")
        PickOpt.Keywords.Add("Title")
        PickOpt.Keywords.Default = RegGetValue("ToolPac", "AnnChgCas", "StrCas", "Upper")
        Dim PickRes As PromptResult = ActEdt.GetKeywords(PickOpt)
        If PickRes.Status <> PromptStatus.OK Then Exit Sub

        ' Save last selection.
        RegPutValue("ToolPac", "AnnChgCas", "StrCas", PickRes.StringResult)

        ' Get case type.
        Dim AdjCase As Integer = CaseString(PickRes.StringResult)

        ' Process annotation objects.
        Using CasTrans = ActDbs.TransactionManager.StartTransaction

            For Each ObjectId In AnnotationList

                ' Process each annotation.
                Dim Ent As Entity = CasTrans.GetObject(ObjectId, OpenMode.ForWrite)
                Dim Text As String = GetText(Ent, True)
                If IsValid(Text) Then

                    ' Convert all text.
                    Dim TempText = ToCase(Text, CType(AdjCase, GenStrings.CaseMethod))

                    ' Restore original formatting codes.
                    TempText = TempText.Replace("\p", "\P")
                    ' Lower, sentence or title case can turn the MText codes \P and \A1; into
                    ' lower-case forms. Only these two are put back, so any other code the case
                    ' change touched stays changed.
                    TempText = TempText.Replace("\a1;", "\A1;")

                    ' Replace back in object.
                    SetText(Ent, TempText)

                End If

            Next

            ' End transaction.
            CasTrans.Commit()

        End Using

    End Sub

    Public Sub ValueClip()
        ' DsAnnValCli:  select a series of objects and the text is
        ' collected into windows clipboard.  Use this to stock the
        ' clipboard with text and then use paste special to put the
        ' information all in the text.

        SetCommandHelp(ActEdt(), "")

        ' Init text.
        Dim Text As String = ""

        ' Set loop status.
        Dim KeepPicking As Boolean = True

        ' Initalize list of objects picked.
        Dim EntityList As New List(Of ObjectId)

        ' Select annotation object in order user desires.
        ActEdt.WriteMessage(vbLf & "DS> Pick annotation objects in order desired ...")
        ' This transaction is only read from and is never committed. Disposing it ends it.
        Using ClipTrans = ActDbs.TransactionManager.StartTransaction()

            ' Define prompt for selecting objects.
            Dim EntityOptions As New PromptEntityOptions(vbCrLf & "DS> Select Annotation Object:")
            EntityOptions.SetRejectMessage(vbCrLf & "Select only supported annotation objects !!!")
            EntityOptions.AddAllowedClass(GetType(BlockReference), True)
            ' False lets every dimension subclass through. The other classes must match exactly.
            EntityOptions.AddAllowedClass(GetType(Dimension), False)
            EntityOptions.AddAllowedClass(GetType(MText), True)
            EntityOptions.AddAllowedClass(GetType(DBText), True)
            EntityOptions.AddAllowedClass(GetType(MLeader), True)
            EntityOptions.AllowObjectOnLockedLayer = True
            EntityOptions.AllowNone = False

            ' Picking continues until any result other than OK, such as Enter or Escape.
            While KeepPicking

                ' Pick entity.
                Dim PickResult As PromptEntityResult = ActEdt.GetEntity(EntityOptions)
                If PickResult.Status = PromptStatus.OK Then

                    ' Get annotation object.
                    Dim TempAnno As Entity = ClipTrans.GetObject(PickResult.ObjectId, OpenMode.ForRead)

                    ' Accumulate text in entities based on their types.
                    If TypeOf TempAnno Is BlockReference Then

                        Dim Blk As BlockReference = TempAnno
                        For Each RefId As ObjectId In Blk.AttributeCollection
                            Dim AttRef As AttributeReference = RefId.GetObject(OpenMode.ForRead)
                            ' Each attribute becomes its own line. Every entry ends with CR LF, so
                            ' the clipboard text ends with a line break.
                            Text &= AttRef.TextString & vbCrLf
                        Next

                    ElseIf TypeOf TempAnno Is Dimension Then

                        Dim Dim1 As Dimension = TempAnno
                        Text &= Dim1.DimensionText & vbCrLf

                    ElseIf TypeOf TempAnno Is MText Then

                        Dim MT As MText = TempAnno
                        Text &= MT.Text & vbCrLf

                    ElseIf TypeOf TempAnno Is DBText Then

                        Dim DBT As DBText = TempAnno
                        Text &= DBT.TextString & vbCrLf

                    ElseIf TypeOf TempAnno Is MLeader Then

                        Dim OneLead = CType(TempAnno, MLeader)
                        Text &= OneLead.MText.Text & vbCrLf

                    End If

                    ' Save list of handles so entities can be unhighlighted.
                    EntityList.Add(PickResult.ObjectId)
                    ' Objects stay highlighted while picking continues. All of them are
                    ' unhighlighted after the loop, whether or not anything was copied.
                    TempAnno.Highlight()

                Else

                    ' Exit loop.
                    KeepPicking = False
                End If
            End While

            ' Copy to clipboard.
            If IsValid(Text) Then

                ' The clipboard is changed only when text was collected. Otherwise its previous
                ' contents stay.
                My.Computer.Clipboard.SetText(Text)
                ActEdt.WriteMessage(vbLf & "DS> Annotation copied to windows clipboard, ready to paste.")

            End If

            ' Unhighlight entities.
            For Each ObjectId In EntityList
                Dim TempAnno As Entity = ClipTrans.GetObject(ObjectId, OpenMode.ForRead)
                TempAnno.Unhighlight()
            Next

        End Using

    End Sub

    Public Sub ValueCopy()
        ' DsAnnValCop:  copy value of one annotation to other annotations.

        SetCommandHelp(ActEdt(), "")

        ' Select source annotation.
        Dim PES As New PromptEntityOptions(vbCr & "DS> Source Annotation")
        Dim PER As PromptEntityResult = ActEdt.GetEntity(PES)
        If PER.Status <> PromptStatus.OK Then Exit Sub

        ' Select target annotation.
        EchoString(ActEdt(), vbCrLf & "DS> Target Annotations ...", True)
        Dim AnnotationList As List(Of ObjectId) = SelectAnnotation()
        If AnnotationList.Count <= 0 Then Exit Sub

        ' Copy value.
        Using CopyTrans = ActDbs.TransactionManager.StartTransaction()

            ' Fetch value in source annotation.
            Dim Ent As Entity = PER.ObjectId.GetObject(OpenMode.ForWrite)
            ' If the source has no text, the transaction ends without a commit and no target
            ' changes.
            If HasText(Ent) Then
                Dim Text As String = GetText(Ent, True)

                ' Copy value to target annotations.
                For Each ObjectId In AnnotationList
                    Dim Ent2 As Entity = ObjectId.GetObject(OpenMode.ForWrite)
                    If HasText(Ent2) Then
                        SetText(Ent2, Text)
                    Else
                        ' This message prints once for each target without text. Those targets are
                        ' skipped and the others still change.
                        EchoString(ActEdt, "DS> One or more entities do not have text properties !!!", True)
                    End If
                Next

                ' End transaction.
                CopyTrans.Commit()

            End If

        End Using

    End Sub

    Public Sub ValueEdit()
        ' DsAnnValEdi:  edit a selected annotation object on screen.

        SetCommandHelp(ActEdt(), "")

        ' Pick object.
        Dim PickOpt As New PromptEntityOptions(vbLf & "DS> Pick Annotation to Edit:")
        Dim TypeList As New List(Of TypedValue)
        TypeList.Add(New TypedValue(0, "ATTDEF,DIMENSION,INSERT,LEADER,MULTILEADER,MTEXT,TEXT,TOLERANCE"))
        Dim PickRes As PromptEntityResult = ActEdt.GetEntity(PickOpt)
        If PickRes.Status <> PromptStatus.OK Then Exit Sub

        ' Change the object.
        Using EdtTrans = ActDbs.TransactionManager.StartTransaction()

            ' Get entity selected.
            Dim Ent As Entity = PickRes.ObjectId.GetObject(OpenMode.ForWrite)

            ' Get value in selected object.
            Dim Stext = GetText(Ent, True).Replace("\P", vbCrLf)
            Dim Window As New GenTextEdit
            Window.TxtBox.Text = Stext
            ' The dialog blocks until it closes, and the transaction stays open during that time.
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(Window)

            ' Place text back in object.
            If IsValid(Window.TxtBox.Text) Then

                ' \P breaks were shown as CR LF in the editor and are turned back here, so line
                ' breaks survive the edit.
                Stext = Window.TxtBox.Text.Replace(vbCrLf, "\P")
                SetText(Ent, Stext)

            End If

            ' End trans.
            EdtTrans.Commit()

        End Using

    End Sub

    Public Sub ValuePreSuf()
        ' DsAnnValPre: Adds prefix suffix to selected text.

        SetCommandHelp(ActEdt(), "")

        ' Select text.
        Dim AnnotationList As List(Of ObjectId) = SelectAnnotation()
        If AnnotationList.Count <= 0 Then Exit Sub

        ' Get user selections.
        Dim PrePicOpt = New PromptStringOptions(vbCrLf & "DS> Prefix (Enter for none):")
        ' Spaces are allowed, so a prefix such as "NO. " keeps its trailing space.
        PrePicOpt.AllowSpaces = True
        Dim PrePicRes As PromptResult = ActEdt.GetString(PrePicOpt)
        If PrePicRes.Status <> PromptStatus.OK Then Exit Sub

        ' Get user selections.
        Dim SufPicOpt = New PromptStringOptions(vbCrLf & "DS> Suffix (Enter for none):")
        SufPicOpt.AllowSpaces = True
        Dim SufPicRes As PromptResult = ActEdt.GetString(SufPicOpt)
        If SufPicRes.Status <> PromptStatus.OK Then Exit Sub

        ' See if program should be executed.
        If PrePicRes.StringResult.Length + SufPicRes.StringResult.Length <= 0 Then
            ' With both answers empty, the command stops before opening a transaction.
            EchoString(ActEdt(), "DS> Nothing To Do !!!", True)
            Exit Sub
        End If

        ' Process text.
        Using AddCaseTrans = ActDbs.TransactionManager.StartTransaction

            For Each ObjectId In AnnotationList

                ' Process each piece of text.
                Dim Ent As Entity = AddCaseTrans.GetObject(ObjectId, OpenMode.ForWrite)
                Dim Stext = GetText(Ent, True)
                ' Example: prefix "(" and suffix ")" turn 12 into (12).
                Dim NewText As String = PrePicRes.StringResult & Stext & SufPicRes.StringResult
                SetText(Ent, NewText)

            Next

            ' End transaction.
            AddCaseTrans.Commit()

        End Using
    End Sub

    Public Sub ValueSwap()
        ' DsAnnValSwa:  swap values between annotation objects.

        SetCommandHelp(ActEdt(), "")

        ' Select first annotation object.
        Dim PES As New PromptEntityOptions(vbCr & "DS> First Annotation")
        Dim PER As PromptEntityResult = ActEdt.GetEntity(PES)
        If PER.Status <> PromptStatus.OK Then Exit Sub

        ' Select second annotation object.
        Dim PES2 As New PromptEntityOptions(vbCr & "DS> Second Annotation")
        Dim PER2 As PromptEntityResult = ActEdt.GetEntity(PES2)
        If PER2.Status <> PromptStatus.OK Then Exit Sub

        ' Proccess annotation.
        Using ValueTrans = ActDbs.TransactionManager.StartTransaction()

            ' Focus on annotation objects.
            Dim Ent As Entity = PER.ObjectId.GetObject(OpenMode.ForWrite)
            Dim Ent2 As Entity = PER2.ObjectId.GetObject(OpenMode.ForWrite)

            ' Swap values if both objects contain text.
            If HasText(Ent) AndAlso HasText(Ent2) Then

                ' Get values.
                Dim Text = GetText(Ent, True)
                ' Both values are read before either is written, so each object ends up with the
                ' other's old text. Picking the same object twice leaves it unchanged.
                Dim Text2 = GetText(Ent2, True)

                ' Set new values.
                SetText(Ent, Text2)
                SetText(Ent2, Text)

            Else

                ' Nothing is written in this case, so the commit below keeps no changes.
                EchoString(ActEdt, "DS> One or more entities do not have text properties !!!", True)

            End If

            ' Stanard end transaction.
            ValueTrans.Commit()

        End Using

    End Sub

    ''' <summary>
    ''' Returns the picked non-block objects, then the attribute references whose tags the user
    ''' chose. Blocks themselves never enter the list, and a block without attributes adds nothing.
    ''' An empty list means the selection was cancelled or nothing qualified, and every caller here
    ''' exits on it.
    ''' </summary>
    Public Function SelectAnnotation() As List(Of ObjectId)
        ' Select annotation objects and make a ObjectId list.

        ' Init.
        Dim AnnotationList As New List(Of ObjectId)
        Dim TypeList As New List(Of Autodesk.AutoCAD.DatabaseServices.TypedValue)
        TypeList.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(0, "ATTDEF,DIMENSION,INSERT,LEADER,MULTILEADER,MTEXT,TEXT,TOLERANCE"))

        ' Prompt.
        ActEdt.WriteMessage(vbLf & "DS> Select Annotation Objects ...")

        ' Create a selection set for recording results.
        Dim SelectionFilter As New Autodesk.AutoCAD.EditorInput.SelectionFilter(TypeList.ToArray)
        Dim SelectionResult As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = ActEdt.GetSelection(SelectionFilter)
        If SelectionResult.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then Return AnnotationList

        ' Setting up tags list.
        Dim TagList As New List(Of String)
        Dim AttributeList As New List(Of KeyValuePair(Of String, ObjectId))

        ' See if there are block attributes.
        Using AnnoTrans = ActDbs.TransactionManager.StartTransaction

            ' Collect all attributes and their tags if present.
            For Each ObjectId In SelectionResult.Value.GetObjectIds

                ' Should the object be a block, check for its attribute tags.
                Dim Ent As Entity = AnnoTrans.GetObject(ObjectId, OpenMode.ForRead)
                If TypeOf Ent Is BlockReference Then

                    ' See if block actually has any attributes.
                    Dim Blk As BlockReference = Ent
                    If Blk.AttributeCollection.Count > 0 Then

                        ' Check all the attributes.
                        For Each RefId As ObjectId In Blk.AttributeCollection
                            Dim AttRef As AttributeReference = RefId.GetObject(OpenMode.ForRead)
                            GenStrings.CheckAdd(TagList, AttRef.Tag)
                            ' Every attribute is kept with its tag so the tag choice below can
                            ' filter all blocks at once.
                            AttributeList.Add(New KeyValuePair(Of String, ObjectId)(AttRef.Tag, RefId))
                        Next

                    End If

                Else

                    ' Add object id to list.
                    AnnotationList.Add(ObjectId)

                End If

            Next

            ' End transaction.
            AnnoTrans.Commit()

        End Using

        ' Do not proceed if no tags.
        If TagList.Count <= 0 Then Return AnnotationList

        ' Sort tag list.
        TagList.Sort()

        ' Let user select tags.
        Dim TagListText As String = GenSelectMod.SelectItem("Select Tags", ToDictionary(TagList, ""), True)

        ' See if user canceled selection.
        If Not IsValid(TagListText) Then Return AnnotationList

        ' Split tag list chosen.
        Dim TagList2 As New List(Of String)(TagListText.Split(CChar(CStr(ChrW(166)))))

        ' Add attributes contained in tags.
        For Each Attribute In AttributeList
            ' Tags are pooled across all picked blocks, so choosing a tag takes that attribute
            ' from every picked block that has it. Cancelling the tag list keeps the non-block
            ' objects and drops every attribute.
            If TagList2.Contains(Attribute.Key) Then AnnotationList.Add(Attribute.Value)
        Next

        ' Return this list.
        Return AnnotationList

    End Function
End Module
