Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Writes a catalog of the listed drawings: one delimited line per drawing with its file data, its summary
''' properties and the counts of its layouts, layers, blocks and model space objects.
''' </summary>
Public Class DwgCatalog
    Private ObjKey As String = "DwgCatGen"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        CatFil.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "CatFil", "")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "CatFil", CatFil.Text)
    End Sub

    Private Sub CatBrw_Click(sender As Object, e As EventArgs) Handles CatBrw.Click
        Using FilDlg As New SaveFileDialog With {.Filter = "Catalog Files (*.csv)|*.csv|All Files (*.*)|*.*", .Title = "Catalog File"}
            If FilDlg.ShowDialog = DialogResult.OK Then CatFil.Text = FilDlg.FileName
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If DwgLst.PrcLst.Rows.Count = 0 Then MsgBox("Nothing to Do!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        If Not GenStrings.IsValid(CatFil.Text) Then MsgBox("No Catalog File Specified", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' The separator is the one the settings dialog keeps for delimited files.
        Dim SepChr As String = GenRegistry.RegGetValue("ToolPac", "AppGenSet", "CsvChr", ",")
        Dim CatLin As New List(Of String) From {String.Join(SepChr, {"Drawing", "Folder", "Size KB", "Modified", "Title", "Subject", "Author", "Keywords", "Layouts", "Layers", "Blocks", "Objects"})}
        For Each WrkRow As DataGridViewRow In DwgLst.PrcLst.Rows
            Dim DwgFil As String = CStr(WrkRow.Cells(0).Value)
            Dim MsgTxt As String = DwgSideDb.DwgSkip(DwgFil, False)
            If MsgTxt = "" Then
                Using DwgDat As Database = DwgSideDb.ReadDwg(DwgFil)
                    Dim SumInf As New DatabaseSummaryInfoBuilder(DwgDat.SummaryInfo)
                    Dim BlkNam As List(Of String) = DwgSideDb.TableNames(DwgDat, DwgDat.BlockTableId)
                    ' Paper layouts are the *Paper_Space blocks; other names starting with * are model space and anonymous blocks.
                    Dim CatVal As Object() = {Path.GetFileName(DwgFil), Path.GetDirectoryName(DwgFil), Format(FileLen(DwgFil) / 1024, "0"),
                        File.GetLastWriteTime(DwgFil).ToString("yyyy-MM-dd HH:mm"), SumInf.Title, SumInf.Subject, SumInf.Author, SumInf.Keywords,
                        BlkNam.Where(Function(BlkStr) BlkStr.ToUpper.StartsWith("*PAPER_SPACE")).Count, DwgSideDb.TableNames(DwgDat, DwgDat.LayerTableId).Count,
                        BlkNam.Where(Function(BlkStr) Not BlkStr.StartsWith("*")).Count, DwgSideDb.ModelIds(DwgDat, Function(WrkEnt) True).Count}
                    ' A value holding the separator or a quote is quoted, its quotes doubled.
                    CatLin.Add(String.Join(SepChr, CatVal.Select(Function(ValObj) CStr(If(ValObj, ""))).Select(Function(ValStr) If(ValStr.Contains(SepChr) OrElse ValStr.Contains(""""), """" & ValStr.Replace("""", """""") & """", ValStr))))
                End Using
                MsgTxt = "Cataloged"
            End If
            WrkRow.Cells(3).Value = MsgTxt
        Next
        File.WriteAllLines(CatFil.Text, CatLin)
        MsgBox((CatLin.Count - 1) & " Drawing(s) Cataloged", MsgBoxStyle.Information, Text)
    End Sub

End Class
