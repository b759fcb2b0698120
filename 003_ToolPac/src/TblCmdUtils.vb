Imports System.IO
Imports System.Text
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Table commands: the cells of a table sent to the clipboard or a file (text, spreadsheet, Word), text read from
''' them into a new table, an image placed in a cell, and table edits (codes stripped, two tables joined, tables scaled).
''' </summary>
Public Module TblCmdUtils

    ''' <summary>A table picked on screen, or Null.</summary>
    Friend Function PickTable(ByVal Edt As Editor, ByVal PmtStr As String) As ObjectId
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> " & PmtStr)
        EntOpt.SetRejectMessage(vbLf & "DS> Selection Error !")
        EntOpt.AddAllowedClass(GetType(Table), True)
        Dim EntRes As PromptEntityResult = Edt.GetEntity(EntOpt)
        Return If(EntRes.Status = PromptStatus.OK, EntRes.ObjectId, ObjectId.Null)
    End Function

    ''' <summary>The tables of a selection (none when it is cancelled).</summary>
    Private Function SelectTables(ByVal Trx As Transaction, ByVal OpnMod As OpenMode) As List(Of Table)
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(CInt(DxfCode.Start), "ACAD_TABLE")}))
        If SelRes.Status <> PromptStatus.OK Then Return New List(Of Table)
        Return SelRes.Value.GetObjectIds.Select(Function(EntOid) CType(Trx.GetObject(EntOid, OpnMod), Table)).ToList
    End Function

    ''' <summary>The cell texts of a table by rows, plain or with their format codes.</summary>
    Friend Function TableText(ByVal WrkTbl As Table, Optional ByVal TxtFmt As FormatOption = FormatOption.IgnoreMtextFormat) As List(Of List(Of String))
        Return Enumerable.Range(0, WrkTbl.Rows.Count).Select(Function(RowIdx) Enumerable.Range(0, WrkTbl.Columns.Count).Select(Function(ColIdx) _
            WrkTbl.Cells(RowIdx, ColIdx).GetTextString(TxtFmt)).ToList).ToList
    End Function

    ''' <summary>Refills a table with the rows given (as many columns as the widest row).</summary>
    Friend Sub TableFill(ByVal WrkTbl As Table, ByVal TxtRow As List(Of List(Of String)))
        WrkTbl.SetSize(TxtRow.Count, TxtRow.Max(Function(RowTxt) RowTxt.Count))
        For RowIdx As Integer = 0 To TxtRow.Count - 1
            For ColIdx As Integer = 0 To TxtRow(RowIdx).Count - 1 : WrkTbl.Cells(RowIdx, ColIdx).TextString = TxtRow(RowIdx)(ColIdx) : Next
        Next
        WrkTbl.RecomputeTableBlock(True)
    End Sub

    ''' <summary>Places rows of text as a new table (SendToTable asks its point), a title given in a row above them.</summary>
    Friend Sub RowsToTable(ByVal TxtRow As List(Of List(Of String)), Optional ByVal TblTit As String = "")
        If TxtRow.Count = 0 Then EchoString(ActEdt, "DS> No Data Found") : Exit Sub
        Using DTG As New DataGridView With {.AllowUserToAddRows = False, .ColumnHeadersVisible = False, .Tag = TblTit}
            For ColIdx As Integer = 0 To TxtRow.Max(Function(RowTxt) RowTxt.Count) - 1 : DTG.Columns.Add("_" & ColIdx, "") : Next
            For Each RowTxt As List(Of String) In TxtRow : DTG.Rows.Add(RowTxt.ToArray) : Next
            SupExtDataGrid.SendToTable(DTG)
        End Using
    End Sub

    ''' <summary>Sends the cells of a picked table to the clipboard, a text file, a spreadsheet or a Word (RTF) file.</summary>
    Public Sub ExportTo(ByVal ExpFmt As TblPrcFmt)
        Dim TblOid As ObjectId = PickTable(ActEdt, "Select Table to Export:")
        If TblOid.IsNull Then Exit Sub
        Dim TxtRow As List(Of List(Of String))
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            TxtRow = TableText(Trx.GetObject(TblOid, OpenMode.ForRead))
        End Using
        If ExpFmt = TblPrcFmt.Clip Then
            Clipboard.SetText(String.Join(vbCrLf, TxtRow.Select(Function(RowTxt) String.Join(vbTab, RowTxt))))
            EchoString(ActEdt, "DS> Table Copied to Clipboard") : Exit Sub
        End If
        Dim FilFlt As String = {"", "Text File (*.txt)|*.txt|Comma Delimited (*.csv)|*.csv", "Word Document (*.rtf)|*.rtf", "Excel Workbook (*.xlsx)|*.xlsx|Excel 97-2003 (*.xls)|*.xls"}(ExpFmt)
        Dim FilNam As String
        Using FilDlg As New SaveFileDialog With {.Filter = FilFlt, .Title = "Export Table"}
            If FilDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            FilNam = FilDlg.FileName
        End Using
        Select Case ExpFmt
            Case TblPrcFmt.File
                Dim SepStr As String = If(Path.GetExtension(FilNam).ToLower = ".csv", ",", vbTab)
                File.WriteAllLines(FilNam, TxtRow.Select(Function(RowTxt) String.Join(SepStr, RowTxt.Select(Function(CelTxt) _
                    If(SepStr = "," AndAlso (CelTxt.Contains(",") OrElse CelTxt.Contains("""")), """" & CelTxt.Replace("""", """""") & """", CelTxt)))))
            Case TblPrcFmt.Word
                ' A table of equal columns, 1.5 inches (2160 twips) each.
                Dim RtfTxt As New StringBuilder("{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\fs20" & vbCrLf)
                For Each RowTxt As List(Of String) In TxtRow
                    RtfTxt.Append("\trowd" & String.Concat(RowTxt.Select(Function(CelTxt, ColIdx) "\clbrdrt\brdrs\clbrdrl\brdrs\clbrdrb\brdrs\clbrdrr\brdrs\cellx" & (ColIdx + 1) * 2160)))
                    RtfTxt.AppendLine(String.Concat(RowTxt.Select(Function(CelTxt) "\pard\intbl " & RtfText(CelTxt) & "\cell")) & "\row")
                Next
                File.WriteAllText(FilNam, RtfTxt.Append("}").ToString, Encoding.ASCII)
            Case TblPrcFmt.Excel
                ' The first row names the columns (made unique), the others are the data.
                Dim DatTbl As New DataTable("Table")
                For Each ColNam As String In TxtRow(0)
                    Dim UniNam As String = If(ColNam = "", "F" & DatTbl.Columns.Count + 1, ColNam)
                    While DatTbl.Columns.Contains(UniNam) : UniNam &= "_" : End While
                    DatTbl.Columns.Add(New DataColumn(UniNam) With {.DefaultValue = ""})
                Next
                For Each RowTxt As List(Of String) In TxtRow.Skip(1) : DatTbl.Rows.Add(RowTxt.ToArray) : Next
                GenDatabase.DbPutDataTable(DatTbl, FilNam, "Sheet1")
        End Select
        EchoString(ActEdt, "DS> Table Exported to " & FilNam)
    End Sub

    ''' <summary>Text escaped for RTF: its control characters and non-ASCII characters.</summary>
    Private Function RtfText(ByVal CelTxt As String) As String
        Return String.Concat(CelTxt.Replace(vbCrLf, vbLf).Select(Function(TxtChr) If(TxtChr = vbLf, "\line ", If(TxtChr = "\"c OrElse TxtChr = "{"c OrElse TxtChr = "}"c, "\" & TxtChr,
            If(AscW(TxtChr) > 127, "\u" & AscW(TxtChr) & "?", CStr(TxtChr))))))
    End Function

    ''' <summary>Reads rows of text from the clipboard, a text file or a spreadsheet into a new table.</summary>
    Public Sub ImportFrom(ByVal ImpFmt As TblPrcFmt)
        Dim TxtRow As New List(Of List(Of String))
        If ImpFmt = TblPrcFmt.Excel Then
            Dim FilNam As String = OpenName("Excel Workbook (*.xls;*.xlsx)|*.xls;*.xlsx")
            If FilNam Is Nothing Then Exit Sub
            Dim TblLst As List(Of String) = GenDatabase.DbGetTableList(FilNam)
            If TblLst.Count = 0 Then EchoString(ActEdt, "DS> No Data Found") : Exit Sub
            Dim TblIdx As Integer = 0
            If TblLst.Count > 1 Then
                Dim IntRes As PromptIntegerResult = ListSelect(ActEdt, TblLst, "Select sheet")
                If IntRes.Status <> PromptStatus.OK Then Exit Sub
                TblIdx = IntRes.Value - 1
            End If
            Dim AllDat As String(,) = GenDatabase.DbGetAllData(FilNam, TblLst(TblIdx))
            For RowIdx As Integer = 0 To AllDat.GetUpperBound(0)
                TxtRow.Add(Enumerable.Range(0, AllDat.GetLength(1)).Select(Function(ColIdx) AllDat(RowIdx, ColIdx) & "").ToList)
            Next
        Else
            ' Clipboard text is tab delimited, a file by tabs or (a .csv file) commas, quoted fields kept whole.
            Dim SrcTxt As String, SepStr As String = vbTab
            If ImpFmt = TblPrcFmt.Clip Then
                SrcTxt = Clipboard.GetText
            Else
                Dim FilNam As String = OpenName("Text File (*.txt)|*.txt|Comma Delimited (*.csv)|*.csv")
                If FilNam Is Nothing Then Exit Sub
                SrcTxt = File.ReadAllText(FilNam)
                If Path.GetExtension(FilNam).ToLower = ".csv" Then SepStr = ","
            End If
            Using TxtPar As New TextFieldParser(New StringReader(SrcTxt)) With {.Delimiters = {SepStr}, .HasFieldsEnclosedInQuotes = True, .TrimWhiteSpace = True}
                While Not TxtPar.EndOfData : TxtRow.Add(TxtPar.ReadFields.ToList) : End While
            End Using
        End If
        RowsToTable(TxtRow)
    End Sub

    ''' <summary>The file named in an open dialog, or Nothing.</summary>
    Private Function OpenName(ByVal FilFlt As String) As String
        Using FilDlg As New OpenFileDialog With {.Filter = FilFlt, .Title = "Import Table"}
            Return If(FilDlg.ShowDialog = DialogResult.OK, FilDlg.FileName, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Places an image file in the table cell picked: as large as the cell allows (its margins kept), its aspect
    ''' kept, centred in the cell.
    ''' </summary>
    Public Sub InsertImage()
        Dim FilNam As String = OpenName("Image Files (*.bmp;*.jpg;*.png;*.tif)|*.bmp;*.jpg;*.jpeg;*.png;*.tif;*.tiff")
        If FilNam Is Nothing Then Exit Sub
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Table Cell:")
        EntOpt.SetRejectMessage(vbLf & "DS> Selection Error !")
        EntOpt.AddAllowedClass(GetType(Table), True)
        Dim EntRes As PromptEntityResult = ActEdt.GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim WrkTbl As Table = Trx.GetObject(EntRes.ObjectId, OpenMode.ForRead)
            Dim HitInf As TableHitTestInfo = WrkTbl.HitTest(EntRes.PickedPoint, Vector3d.ZAxis)
            If HitInf.Row < 0 OrElse HitInf.Column < 0 Then EchoString(ActEdt, "DS> No Cell Picked") : Exit Sub
            Dim CelWid As Double = WrkTbl.Columns(HitInf.Column).Width, CelHgt As Double = WrkTbl.Rows(HitInf.Row).Height
            ' The cell's upper left corner; the table runs right and down from its insertion point.
            Dim CelPnt As Point3d = WrkTbl.Position + New Vector3d(Enumerable.Range(0, HitInf.Column).Sum(Function(ColIdx) WrkTbl.Columns(ColIdx).Width),
                -Enumerable.Range(0, HitInf.Row).Sum(Function(RowIdx) WrkTbl.Rows(RowIdx).Height), 0)
            Dim ImgDef As RasterImageDef = SupExtDatabase.ImageLoad(ActDbs, FilNam, "")
            Dim MrgLen As Double = Math.Min(CelWid, CelHgt) * 0.05
            Dim SclFac As Double = Math.Min((CelWid - 2 * MrgLen) / ImgDef.Size.X, (CelHgt - 2 * MrgLen) / ImgDef.Size.Y)
            Dim ImgWid As Double = ImgDef.Size.X * SclFac, ImgHgt As Double = ImgDef.Size.Y * SclFac
            Dim NewImg As New RasterImage With {.ImageDefId = ImgDef.ObjectId}
            NewImg.Orientation = New CoordinateSystem3d(CelPnt + New Vector3d((CelWid - ImgWid) / 2, -(CelHgt + ImgHgt) / 2, 0), New Vector3d(ImgWid, 0, 0), New Vector3d(0, ImgHgt, 0))
            ActSpc.AppendEntity(NewImg)
            Trx.AddNewlyCreatedDBObject(NewImg, True)
            NewImg.AssociateRasterDef(ImgDef)
            Trx.Commit()
        End Using
    End Sub

    ''' <summary>Removes the mtext format codes from the cells of the selected tables.</summary>
    Public Sub StripCodes()
        Dim CelCnt As Integer
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each WrkTbl As Table In SelectTables(Trx, OpenMode.ForWrite)
                For Each WrkCel As Cell In From RowIdx In Enumerable.Range(0, WrkTbl.Rows.Count) From ColIdx In Enumerable.Range(0, WrkTbl.Columns.Count) Select WrkTbl.Cells(RowIdx, ColIdx)
                    Dim PlnTxt As String = WrkCel.GetTextString(FormatOption.IgnoreMtextFormat)
                    If PlnTxt = WrkCel.TextString Then Continue For
                    WrkCel.TextString = PlnTxt
                    CelCnt += 1
                Next
                WrkTbl.RecomputeTableBlock(True)
            Next
            Trx.Commit()
        End Using
        EchoString(ActEdt, "DS> Total of (" & CelCnt & ") Cells Stripped")
    End Sub

    ''' <summary>Adds the rows of a second table below those of the first and erases the second.</summary>
    Public Sub JoinTwo()
        Dim FstOid As ObjectId = PickTable(ActEdt, "Select First Table:")
        If FstOid.IsNull Then Exit Sub
        Dim SecOid As ObjectId = PickTable(ActEdt, "Select Table to Join:")
        If SecOid.IsNull Then Exit Sub
        If SecOid = FstOid Then EchoString(ActEdt, "DS> Same Table Selected") : Exit Sub
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim FstTbl As Table = Trx.GetObject(FstOid, OpenMode.ForWrite), SecTbl As Table = Trx.GetObject(SecOid, OpenMode.ForWrite)
            TableFill(FstTbl, TableText(FstTbl, FormatOption.FormatOptionNone).Concat(TableText(SecTbl, FormatOption.FormatOptionNone)).ToList)
            SecTbl.Erase()
            Trx.Commit()
            EchoString(ActEdt, "DS> Tables Joined: " & FstTbl.Rows.Count & " Rows")
        End Using
    End Sub

    ''' <summary>Scales the selected tables (text, rows, columns and margins) about their insertion points.</summary>
    Public Sub StyleScale()
        Dim DblOpt As New PromptDoubleOptions(vbLf & "DS> Table Scale Factor:") With {.AllowNegative = False, .AllowZero = False}
        DblOpt.DefaultValue = CDbl(GenRegistry.RegGetValue("ToolPac", "TblStyScl", "SclFac", 1.0))
        Dim DblRes As PromptDoubleResult = ActEdt.GetDouble(DblOpt)
        If DblRes.Status <> PromptStatus.OK Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", "TblStyScl", "SclFac", DblRes.Value)
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim TblLst As List(Of Table) = SelectTables(Trx, OpenMode.ForWrite)
            For Each WrkTbl As Table In TblLst
                WrkTbl.TransformBy(Matrix3d.Scaling(DblRes.Value, WrkTbl.Position))
                WrkTbl.RecomputeTableBlock(True)
            Next
            Trx.Commit()
            EchoString(ActEdt, "DS> Total of (" & TblLst.Count & ") Tables Scaled")
        End Using
    End Sub

End Module
