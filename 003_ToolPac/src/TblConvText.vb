Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Selected text and mtext objects as a table: texts on one line (within half a text height) make a row, read top
''' down; their left x places them in columns found from all the texts, so gaps stay empty cells.
''' </summary>
Public Class TblConvText
    Private ObjKey As String = "TblCnvTxt"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        EraSrc.Checked = CBool(GenRegistry.RegGetValue("ToolPac", ObjKey, "EraSrc", EraSrc.Checked))
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        GenRegistry.RegPutValue("ToolPac", ObjKey, "EraSrc", EraSrc.Checked)
        Opacity = 0
        ' Only TEXT and MTEXT pass, so every entity below is either MText or DBText.
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter({New TypedValue(CInt(DxfCode.Start), "TEXT,MTEXT")}))
        If SelRes.Status = PromptStatus.OK Then
            Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                ' Each text as its point, height and string.
                Dim TxtLst = SelRes.Value.GetObjectIds.Select(Function(EntOid) Trx.GetObject(EntOid, OpenMode.ForWrite)).Select(Function(TxtEnt) If(TypeOf TxtEnt Is MText,
                    (Ent:=CType(TxtEnt, Entity), Pnt:=CType(TxtEnt, MText).Location, Hgt:=CType(TxtEnt, MText).TextHeight, Str:=CType(TxtEnt, MText).Text),
                    (Ent:=CType(TxtEnt, Entity), Pnt:=CType(TxtEnt, DBText).Position, Hgt:=CType(TxtEnt, DBText).Height, Str:=CType(TxtEnt, DBText).TextString))).ToList
                ' One tolerance serves both rows and columns: heights 2.5 and 5 give 2.5.
                Dim TxtTol As Double = TxtLst.Max(Function(TxtItm) TxtItm.Hgt) / 2
                Dim ColX As New List(Of Double)
                For Each PntX As Double In TxtLst.Select(Function(TxtItm) TxtItm.Pnt.X).OrderBy(Function(x) x)
                    ' A column starts where an x lies more than the tolerance right of the current
                    ' column's start: x 0, 1, 2, 10 with tolerance 2.5 give starts 0 and 10.
                    If ColX.Count = 0 OrElse PntX - ColX.Last > TxtTol Then ColX.Add(PntX)
                Next
                Dim TxtRow As New List(Of List(Of String))
                ' Starting at the largest Double makes the topmost text always open the first row.
                Dim RowY As Double = Double.MaxValue
                For Each TxtItm In TxtLst.OrderByDescending(Function(x) x.Pnt.Y)
                    ' A row is measured from its topmost text, and each new row holds one empty
                    ' cell per column.
                    If RowY - TxtItm.Pnt.Y > TxtTol Then TxtRow.Add(Enumerable.Repeat("", ColX.Count).ToList) : RowY = TxtItm.Pnt.Y
                    ' The first column starts at the smallest x, so every text finds an index and
                    ' the result is never -1.
                    Dim ColIdx As Integer = ColX.FindLastIndex(Function(x) x <= TxtItm.Pnt.X + TxtTol)
                    ' Texts landing in one cell are joined by a space, top down; Trim drops the
                    ' leading space before a cell's first entry.
                    TxtRow.Last()(ColIdx) = (TxtRow.Last()(ColIdx) & " " & TxtItm.Str).Trim
                Next
                TblCmdUtils.RowsToTable(TxtRow, TblTit.Text.Trim)
                ' The texts were opened for write so they can be erased here.
                If EraSrc.Checked Then TxtLst.ForEach(Sub(TxtItm) TxtItm.Ent.Erase())
                ' Without Commit the erasures are undone when the transaction is disposed.
                Trx.Commit()
            End Using
        End If
        Close()
    End Sub

End Class
