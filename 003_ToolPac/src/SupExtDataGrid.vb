Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Sends the rows of a DataGridView to the drawing: as text on the command line or as a table.
''' </summary>
Public Module SupExtDataGrid

    ''' <summary>
    ''' Writes the grid to the command line in aligned columns, the visible headers first and
    ''' underlined.
    ''' </summary>
    <Extension()> Public Sub PromptOutput(ByVal WrkGrd As DataGridView)
        Dim TxtRow As List(Of List(Of String)) = GridText(WrkGrd)
        If WrkGrd.ColumnHeadersVisible Then
            TxtRow.Insert(0, WrkGrd.Columns.Cast(Of DataGridViewColumn).Select(Function(WrkCol) WrkCol.HeaderText).ToList)
        End If
        If TxtRow.Count = 0 Then Exit Sub
        Dim ColWid As List(Of Integer) = Enumerable.Range(0, WrkGrd.ColumnCount).Select(Function(ColIdx) TxtRow.Max(Function(RowTxt) RowTxt(ColIdx).Length)).ToList
        If WrkGrd.ColumnHeadersVisible Then TxtRow.Insert(1, ColWid.Select(Function(WidVal) New String("-"c, WidVal)).ToList)
        For Each RowTxt As List(Of String) In TxtRow
            SupExtEditor.ActEdt().WriteMessage(vbLf & String.Join("  ", RowTxt.Select(Function(CelTxt, ColIdx) CelTxt.PadRight(ColWid(ColIdx)))).TrimEnd)
        Next
        SupExtEditor.ActEdt().WriteMessage(vbLf)
    End Sub

    ''' <summary>
    ''' Places the grid as a table in the current space at a picked point (its top left): the
    ''' title from the grid's Tag in the first row when there is one, then the rows. Text is the
    ''' drawing's TEXTSIZE high and the columns are as wide as the longest text needs.
    ''' </summary>
    Public Sub SendToTable(ByVal WrkGrd As DataGridView)
        Dim PntRes As PromptPointResult = SupExtEditor.ActEdt().GetPoint(New PromptPointOptions(vbLf & "DS> Table Insertion Point:"))
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim TxtRow As List(Of List(Of String)) = GridText(WrkGrd)
        Dim TblTit As String = Convert.ToString(WrkGrd.Tag)
        If TblTit <> "" Then TxtRow.Insert(0, Enumerable.Range(0, WrkGrd.ColumnCount).Select(Function(ColIdx) If(ColIdx = 0, TblTit, "")).ToList)
        If TxtRow.Count = 0 OrElse WrkGrd.ColumnCount = 0 Then Exit Sub
        Dim TxtHgt As Double = CDbl(Core.Application.GetSystemVariable("TEXTSIZE"))
        Dim MaxLen As Integer = Math.Max(1, TxtRow.Max(Function(RowTxt) RowTxt.Max(Function(CelTxt) CelTxt.Length)))
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            Dim SpcRec As BlockTableRecord = ActTra.GetObject(SupExtDatabase.ActDbs().CurrentSpaceId, OpenMode.ForWrite)
            Dim NewTbl As New Table
            NewTbl.SetDatabaseDefaults()
            NewTbl.Position = PntRes.Value
            NewTbl.SetSize(TxtRow.Count, WrkGrd.ColumnCount)
            NewTbl.SetRowHeight(TxtHgt * 2)
            NewTbl.SetColumnWidth(TxtHgt * (MaxLen + 2))
            For RowIdx As Integer = 0 To TxtRow.Count - 1
                For ColIdx As Integer = 0 To WrkGrd.ColumnCount - 1
                    NewTbl.Cells(RowIdx, ColIdx).TextHeight = TxtHgt
                    NewTbl.Cells(RowIdx, ColIdx).TextString = TxtRow(RowIdx)(ColIdx)
                Next
            Next
            SpcRec.AppendEntity(NewTbl)
            ActTra.AddNewlyCreatedDBObject(NewTbl, True)
            NewTbl.RecomputeTableBlock(True)
            ActTra.Commit()
        End Using
    End Sub

    ''' <summary>The cell texts of the rows other than the new-entry row.</summary>
    Private Function GridText(ByVal WrkGrd As DataGridView) As List(Of List(Of String))
        Return WrkGrd.Rows.Cast(Of DataGridViewRow).Where(Function(WrkRow) Not WrkRow.IsNewRow).Select(Function(WrkRow) _
            WrkRow.Cells.Cast(Of DataGridViewCell).Select(Function(WrkCel) Convert.ToString(WrkCel.Value)).ToList).ToList
    End Function

End Module
