Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' GenPltMrg: a copy of the drawing per row of a comma separated data file (first line: field names), its attributes
''' tagged with a field name and each "&lt;FIELD&gt;" in its texts given the row's values, written to the output folder.
''' </summary>
Public Class PlotMailMerge

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' Registry section "GenPltMrg" holds the data file and output folder between sessions.
        DatFil.Text = GenRegistry.RegGetValue("ToolPac", "GenPltMrg", "DatFil", "")
        OutDir.Text = GenRegistry.RegGetValue("ToolPac", "GenPltMrg", "OutDir", CStr(Core.Application.GetSystemVariable("DWGPREFIX")))
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", "GenPltMrg", "DatFil", DatFil.Text)
        GenRegistry.RegPutValue("ToolPac", "GenPltMrg", "OutDir", OutDir.Text)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Only existence of the data file and a non-blank folder name are checked here.
        If Not File.Exists(DatFil.Text) OrElse OutDir.Text.Trim = "" Then MsgBox("Data File Or Folder Missing!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Directory.CreateDirectory(OutDir.Text)
        ' Blank lines are dropped; DefaultIfEmpty("") keeps LinLst(0) valid for an empty file,
        ' which then yields one empty field name and no rows, so nothing is written.
        Dim LinLst As List(Of String) = File.ReadAllLines(DatFil.Text).Where(Function(LinStr) LinStr.Trim <> "").DefaultIfEmpty("").ToList
        ' Header names are trimmed and keep their case; attribute tags are matched to them without
        ' case, text markers with case.
        Dim FldNam As String() = LinLst(0).Split(","c).Select(Function(FldStr) FldStr.Trim).ToArray
        Dim DwgNam As String = Path.GetFileNameWithoutExtension(CStr(Core.Application.GetSystemVariable("DWGNAME")))
        For RowNum As Integer = 1 To LinLst.Count - 1
            ' Padding with one comma per field makes short rows still give a value for every
            ' field: header "A,B,C" and row "1" split "1,,,," into "1" and empties, so B and C
            ' become empty.
            Dim FldVal As String() = (LinLst(RowNum) & New String(","c, FldNam.Length)).Split(","c).Select(Function(FldStr) FldStr.Trim).ToArray
            ' Wblock gives a whole in-memory copy of the active drawing per row; the copy is
            ' disposed once saved.
            Using CpyDbs As Database = ActDbs.Wblock()
                Using Trx As Transaction = CpyDbs.TransactionManager.StartTransaction()
                    ' Only the copy's current space is walked, so entities in other layouts keep
                    ' their text.
                    For Each EntOid As ObjectId In CType(Trx.GetObject(CpyDbs.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                        Dim WrkEnt As Entity = CType(Trx.GetObject(EntOid, OpenMode.ForWrite), Entity)
                        ' Only single-line DBText gets markers replaced; block references go on to
                        ' their attributes below.
                        If TypeOf WrkEnt Is DBText Then CType(WrkEnt, DBText).TextString = MrgStr(CType(WrkEnt, DBText).TextString, FldNam, FldVal)
                        If TypeOf WrkEnt IsNot BlockReference Then Continue For
                        For Each AttOid As ObjectId In CType(WrkEnt, BlockReference).AttributeCollection
                            Dim WrkAtt As AttributeReference = CType(Trx.GetObject(AttOid, OpenMode.ForWrite), AttributeReference)
                            ' The first field whose name equals the tag, ignoring case, supplies
                            ' the value; unmatched attributes are left as they are.
                            Dim FldIdx As Integer = Array.FindIndex(FldNam, Function(FldStr) FldStr.ToUpper = WrkAtt.Tag.ToUpper)
                            If FldIdx >= 0 Then WrkAtt.TextString = FldVal(FldIdx)
                        Next
                    Next
                    Trx.Commit()
                End Using
                ' Output is the drawing name, a hyphen and the 1-based row number, e.g.
                ' "Plan-1.dwg" for the first data row.
                CpyDbs.SaveAs(Path.Combine(OutDir.Text, DwgNam & "-" & RowNum & ".dwg"), DwgVersion.Current)
            End Using
        Next
        ' Counts data rows (lines after the header), which equals the drawings saved when none
        ' throws.
        EchoString(ActEdt, "DS> " & LinLst.Count - 1 & " Merged Drawing(s) Written [" & OutDir.Text & "]")
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Replaces each "&lt;name&gt;" marker in field order; a value that itself contains a later
    ''' field's marker is replaced again by that later field.
    ''' </summary>
    Private Function MrgStr(ByVal TxtStr As String, ByVal FldNam As String(), ByVal FldVal As String()) As String
        For FldIdx As Integer = 0 To FldNam.Length - 1
            TxtStr = TxtStr.Replace("<" & FldNam(FldIdx) & ">", FldVal(FldIdx))
        Next
        Return TxtStr
    End Function

End Class
