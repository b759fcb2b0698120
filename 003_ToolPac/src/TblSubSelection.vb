Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Table sub-selection palette: picks a table, then selects the cells of a typed range (as "B2:C4", columns by letter,
''' rows by number) as the table's sub-selection, and lists their text.
''' </summary>
Public Class TblSubSelection

    ''' <summary>
    ''' Stays Null until a table is picked; a cancelled pick keeps the previous table.
    ''' </summary>
    Private TblOid As ObjectId = ObjectId.Null

    Private Sub TblBtn_Click(sender As Object, e As EventArgs) Handles TblBtn.Click
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Table:")
        EntOpt.SetRejectMessage(vbLf & "DS> Select a Table Only !")
        EntOpt.AddAllowedClass(GetType(Table), False)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status = PromptStatus.OK Then TblOid = EntRes.ObjectId
    End Sub

    Private Sub SelBtn_Click(sender As Object, e As EventArgs) Handles SelBtn.Click
        CelLst.Items.Clear()
        ' Uppercasing first lets "b2:c4" match; groups 1 and 2 are the first cell, 3 and 4 the
        ' optional second.
        Dim RngMat As Match = Regex.Match(RngTxt.Text.Trim.ToUpper, "^([A-Z]+)(\d+)(?::([A-Z]+)(\d+))?$")
        If TblOid.IsNull OrElse Not RngMat.Success Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Table and Range (as B2:C4) Needed !!!") : Exit Sub
        ' Rows become zero-based: "B2" gives row 1, column 1.
        Dim TopRow As Integer = CInt(RngMat.Groups(2).Value) - 1, LftCol As Integer = ColIndex(RngMat.Groups(1).Value)
        ' Without a second cell the range is the single first cell.
        Dim BotRow As Integer = If(RngMat.Groups(4).Success, CInt(RngMat.Groups(4).Value) - 1, TopRow)
        Dim RgtCol As Integer = If(RngMat.Groups(3).Success, ColIndex(RngMat.Groups(3).Value), LftCol)
        ' The document is locked because the table is opened for write from a button click rather
        ' than from a command.
        Using DocLck = SupExtEditor.ActEdt.Document.LockDocument, WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim WrkTbl As Table = CType(WrkTrn.GetObject(TblOid, OpenMode.ForWrite), Table)
            ' Exit Sub here disposes the lock and the transaction without Commit, leaving the
            ' table untouched.
            If Math.Max(TopRow, BotRow) >= WrkTbl.Rows.Count OrElse Math.Max(LftCol, RgtCol) >= WrkTbl.Columns.Count Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Range Outside Table !!!") : Exit Sub
            ' Min and Max make "C4:B2" select the same cells as "B2:C4".
            WrkTbl.SetSubSelection(CellRange.Create(WrkTbl, Math.Min(TopRow, BotRow), Math.Min(LftCol, RgtCol), Math.Max(TopRow, BotRow), Math.Max(LftCol, RgtCol)))
            For RowIdx As Integer = Math.Min(TopRow, BotRow) To Math.Max(TopRow, BotRow)
                For ColIdx As Integer = Math.Min(LftCol, RgtCol) To Math.Max(LftCol, RgtCol)
                    ' The label letter is one character built from the index, so it equals the
                    ' typed letters only for columns A to Z.
                    CelLst.Items.Add(ChrW(65 + ColIdx) & (RowIdx + 1) & ": " & WrkTbl.Cells(RowIdx, ColIdx).GetTextString(FormatOption.IgnoreMtextFormat))
                Next
            Next
            WrkTrn.Commit()
        End Using
    End Sub

    ''' <summary>Column letters to a zero-based index (A = 0, AA = 26).</summary>
    Private Shared Function ColIndex(ByVal ColStr As String) As Integer
        ' Bijective base 26 read left to right: "AB" gives (0*26+1)*26+2 = 28, and subtracting 1
        ' gives index 27.
        Return ColStr.Aggregate(0, Function(ColNum, ColChr) ColNum * 26 + AscW(ColChr) - 64) - 1
    End Function

End Class
