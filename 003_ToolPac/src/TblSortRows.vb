Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Sorts the rows of a picked table by one column, the heading rows kept on top: by number when every key is one,
''' else by text.
''' </summary>
Public Class TblSortRows
    Private ObjKey As String = "TblSrtRow"
    ''' <summary>
    ''' Set by each pick; Accept stays disabled until a pick succeeds.
    ''' </summary>
    Private TblOid As ObjectId

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        HdrRow.Value = CInt(GenRegistry.RegGetValue("ToolPac", ObjKey, "HdrRow", HdrRow.Value))
        SrtDsc.Checked = CBool(GenRegistry.RegGetValue("ToolPac", ObjKey, "SrtDsc", SrtDsc.Checked))
        Accept.Enabled = False
    End Sub

    Private Sub ObjSel_Click(sender As Object, e As EventArgs) Handles ObjSel.Click
        TblOid = TblCmdUtils.PickTable(SupExtEditor.ActEdt, "Select Table to Sort:")
        If TblOid.IsNull Then Exit Sub
        SrtCol.Items.Clear()
        Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' One entry per column, so the list's selected index is the zero-based column index
            ' used for the keys.
            For ColIdx As Integer = 1 To CType(Trx.GetObject(TblOid, OpenMode.ForRead), Table).Columns.Count : SrtCol.Items.Add("Column " & ColIdx) : Next
        End Using
        SrtCol.SelectedIndex = 0
        Accept.Enabled = True
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        GenRegistry.RegPutValue("ToolPac", ObjKey, "HdrRow", HdrRow.Value)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "SrtDsc", SrtDsc.Checked)
        Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim WrkTbl As Table = Trx.GetObject(TblOid, OpenMode.ForWrite)
            Dim TxtRow As List(Of List(Of String)) = TblCmdUtils.TableText(WrkTbl, FormatOption.FormatOptionNone)
            ' The keys are the plain texts of the column; the rows keep their format codes.
            Dim KeyTxt As List(Of String) = TblCmdUtils.TableText(WrkTbl).Select(Function(RowTxt) RowTxt(SrtCol.SelectedIndex)).ToList
            ' Clamped so a heading count beyond the rows leaves every row a heading and the range
            ' below empty; with 5 rows and 2 headings, rows 2 to 4 are sorted.
            Dim HdrCnt As Integer = Math.Min(CInt(HdrRow.Value), TxtRow.Count)
            Dim RowIdx As List(Of Integer) = Enumerable.Range(HdrCnt, TxtRow.Count - HdrCnt).ToList
            Dim NumVal As Double
            ' One key that is not a number makes the whole column sort as text, where "10" comes
            ' before "9"; NumVal only receives the parse result.
            If RowIdx.All(Function(KeyIdx) Double.TryParse(KeyTxt(KeyIdx), NumVal)) Then
                ' OrderBy is stable, so rows with equal keys keep their table order.
                RowIdx = RowIdx.OrderBy(Function(KeyIdx) CDbl(KeyTxt(KeyIdx))).ToList
            Else
                RowIdx = RowIdx.OrderBy(Function(KeyIdx) KeyTxt(KeyIdx), StringComparer.CurrentCultureIgnoreCase).ToList
            End If
            ' Descending is the ascending order reversed, so rows with equal keys also come out
            ' reversed.
            If SrtDsc.Checked Then RowIdx.Reverse()
            ' Headings first, then the sorted rows, written back into the same table.
            TblCmdUtils.TableFill(WrkTbl, TxtRow.Take(HdrCnt).Concat(RowIdx.Select(Function(KeyIdx) TxtRow(KeyIdx))).ToList)
            ' Without Commit the refill is undone when the transaction is disposed.
            Trx.Commit()
        End Using
        Close()
    End Sub

End Class
