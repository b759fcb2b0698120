Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Runtime.CompilerServices
Imports System.Text

''' <summary>
''' DataGridView helpers: filling, adding and deleting rows, moving the selected rows, sorting and
''' showing a grid in the browser. The row for new entries always stays last.
''' </summary>
Public Module GenDataGrid

    ''' <summary>
    ''' Fills a grid with one Name / Value row per dictionary entry, adding the two columns when the
    ''' grid has none.
    ''' </summary>
    <Extension()> Public Sub FillFromDictionary(ByVal WrkGrd As DataGridView, ByVal WrkDic As Dictionary(Of String, String))
        If WrkGrd.ColumnCount = 0 Then
            WrkGrd.Columns.Add("Name", "Name")
            WrkGrd.Columns.Add("Value", "Value")
        End If
        For Each KeyVal As KeyValuePair(Of String, String) In WrkDic
            WrkGrd.Rows.Add(KeyVal.Key, KeyVal.Value)
        Next
    End Sub

    Public Sub MoveRowsDown(ByVal WrkGrd As DataGridView)
        Dim RowLst As List(Of DataGridViewRow) = DataRows(WrkGrd)
        ' From the bottom up, a selected row swaps with the unselected row below it.
        For RowIdx As Integer = RowLst.Count - 2 To 0 Step -1
            If RowLst(RowIdx).Selected AndAlso Not RowLst(RowIdx + 1).Selected Then SwapRows(RowLst, RowIdx, RowIdx + 1)
        Next
        Reorder(WrkGrd, RowLst)
    End Sub

    Public Sub MoveRowsToBottom(ByVal WrkGrd As DataGridView)
        Dim RowLst As List(Of DataGridViewRow) = DataRows(WrkGrd)
        Reorder(WrkGrd, RowLst.Where(Function(WrkRow) Not WrkRow.Selected).Concat(RowLst.Where(Function(WrkRow) WrkRow.Selected)).ToList)
    End Sub

    Public Sub MoveRowsToTop(ByVal WrkGrd As DataGridView)
        Dim RowLst As List(Of DataGridViewRow) = DataRows(WrkGrd)
        Reorder(WrkGrd, RowLst.Where(Function(WrkRow) WrkRow.Selected).Concat(RowLst.Where(Function(WrkRow) Not WrkRow.Selected)).ToList)
    End Sub

    Public Sub MoveRowsUp(ByVal WrkGrd As DataGridView)
        Dim RowLst As List(Of DataGridViewRow) = DataRows(WrkGrd)
        ' From the top down, a selected row swaps with the unselected row above it, so a block of
        ' selected rows at the top stays put.
        For RowIdx As Integer = 1 To RowLst.Count - 1
            If RowLst(RowIdx).Selected AndAlso Not RowLst(RowIdx - 1).Selected Then SwapRows(RowLst, RowIdx, RowIdx - 1)
        Next
        Reorder(WrkGrd, RowLst)
    End Sub

    ''' <summary>
    ''' Adds an empty row above the new-entry row and makes its first cell current.
    ''' </summary>
    Public Sub RowAdd(ByVal WrkGrd As DataGridView)
        WrkGrd.EndEdit()
        Dim RowIdx As Integer = WrkGrd.Rows.Add()
        WrkGrd.CurrentCell = WrkGrd.Item(0, RowIdx)
    End Sub

    ''' <summary>
    ''' Deletes the selected rows, or the current row when none is selected.
    ''' </summary>
    Public Sub RowDelete(ByVal WrkGrd As DataGridView)
        WrkGrd.EndEdit()
        For Each WrkRow As DataGridViewRow In DataRows(WrkGrd).Where(Function(DatRow) DatRow.Selected).ToList
            WrkGrd.Rows.Remove(WrkRow)
        Next
    End Sub

    ''' <summary>
    ''' Writes the grid as an HTML table, headers first, to a temporary file and opens it.
    ''' </summary>
    Public Sub SendToBrowser(ByVal WrkGrd As DataGridView, ByVal TitStr As String)
        Dim HtmStr As New StringBuilder("<html><head><meta charset=""utf-8""><title>" & WebUtility.HtmlEncode(TitStr) & "</title></head><body>")
        If Not String.IsNullOrEmpty(TitStr) Then HtmStr.Append("<h3>" & WebUtility.HtmlEncode(TitStr) & "</h3>")
        HtmStr.Append("<table border=""1"" cellspacing=""0"" cellpadding=""3""><tr>")
        For Each WrkCol As DataGridViewColumn In WrkGrd.Columns
            HtmStr.Append("<th>" & WebUtility.HtmlEncode(WrkCol.HeaderText) & "</th>")
        Next
        HtmStr.Append("</tr>")
        For Each WrkRow As DataGridViewRow In WrkGrd.Rows
            If WrkRow.IsNewRow Then Continue For
            HtmStr.Append("<tr>")
            For Each WrkCel As DataGridViewCell In WrkRow.Cells
                HtmStr.Append("<td>" & WebUtility.HtmlEncode(Convert.ToString(WrkCel.Value)) & "</td>")
            Next
            HtmStr.Append("</tr>")
        Next
        HtmStr.Append("</table></body></html>")
        Dim HtmFil As String = Path.Combine(Path.GetTempPath, "ToolPac " & DateTime.Now.ToString("yyyyMMddHHmmssfff") & ".html")
        File.WriteAllText(HtmFil, HtmStr.ToString)
        GenSystem.FileLaunch(HtmFil)
    End Sub

    ''' <summary>
    ''' Sorts on a column: "A" ascending, "D" descending.
    ''' </summary>
    Public Sub Sort(ByVal WrkGrd As DataGridView, ByVal ColIdx As Integer, ByVal SrtDir As String)
        WrkGrd.EndEdit()
        WrkGrd.Sort(WrkGrd.Columns(ColIdx), If(SrtDir.ToUpper.StartsWith("D"), ListSortDirection.Descending, ListSortDirection.Ascending))
    End Sub

    ''' <summary>
    ''' The rows other than the new-entry row, in order. The current row counts as selected when
    ''' no row is.
    ''' </summary>
    Private Function DataRows(ByVal WrkGrd As DataGridView) As List(Of DataGridViewRow)
        WrkGrd.EndEdit()
        Dim RowLst As List(Of DataGridViewRow) = WrkGrd.Rows.Cast(Of DataGridViewRow).Where(Function(WrkRow) Not WrkRow.IsNewRow).ToList
        If Not RowLst.Any(Function(WrkRow) WrkRow.Selected) AndAlso WrkGrd.CurrentRow IsNot Nothing AndAlso Not WrkGrd.CurrentRow.IsNewRow Then
            WrkGrd.CurrentRow.Selected = True
        End If
        Return RowLst
    End Function

    ''' <summary>
    ''' Puts the rows back in the given order, keeping their selection.
    ''' </summary>
    Private Sub Reorder(ByVal WrkGrd As DataGridView, ByVal RowLst As List(Of DataGridViewRow))
        Dim SelLst As List(Of DataGridViewRow) = RowLst.Where(Function(WrkRow) WrkRow.Selected).ToList
        For Each WrkRow As DataGridViewRow In RowLst
            WrkGrd.Rows.Remove(WrkRow)
        Next
        For RowIdx As Integer = 0 To RowLst.Count - 1
            WrkGrd.Rows.Insert(RowIdx, RowLst(RowIdx))
        Next
        WrkGrd.ClearSelection()
        For Each WrkRow As DataGridViewRow In SelLst
            WrkRow.Selected = True
        Next
    End Sub

    Private Sub SwapRows(ByVal RowLst As List(Of DataGridViewRow), ByVal OneIdx As Integer, ByVal TwoIdx As Integer)
        Dim WrkRow As DataGridViewRow = RowLst(OneIdx)
        RowLst(OneIdx) = RowLst(TwoIdx) : RowLst(TwoIdx) = WrkRow
    End Sub

End Module
