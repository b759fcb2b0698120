Imports System.IO

''' <summary>
''' Compares each listed drawing with the current one (as DwgCompDetail does) and shows how many differences each
''' has; the differences themselves go to the report file when one is named.
''' </summary>
Public Class DwgCompMulti
    Private ObjKey As String = "DwgCmpMul"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ObjHnd.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "ObjHnd", False)
        RepFil.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "RepFil", "")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ObjHnd", ObjHnd.Checked)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "RepFil", RepFil.Text)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If DwgLst.PrcLst.Rows.Count = 0 Then MsgBox("Nothing to Do!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' Without By Handle the objects are compared as counts per type and layer, so drawings made apart can match.
        Dim CurSig = DwgCompDetail.Signature(SupExtDatabase.ActDbs, ObjHnd.Checked)
        Dim RepLin As New List(Of String)
        For Each WrkRow As DataGridViewRow In DwgLst.PrcLst.Rows
            Dim DwgFil As String = CStr(WrkRow.Cells(0).Value)
            Dim MsgTxt As String = DwgSideDb.DwgSkip(DwgFil, False)
            If MsgTxt = "" Then
                Dim DifLst = DwgCompDetail.Differences(CurSig, DwgCompDetail.FileSig(DwgFil, ObjHnd.Checked), "Current", Path.GetFileName(DwgFil))
                MsgTxt = If(DifLst.Count = 0, "Identical", DifLst.Count & " Difference(s)")
                RepLin.Add(DwgFil & ": " & MsgTxt)
                RepLin.AddRange(DifLst.Select(Function(DifStr) "    " & DifStr))
            End If
            WrkRow.Cells(3).Value = MsgTxt
        Next
        If GenStrings.IsValid(RepFil.Text) Then File.WriteAllLines(RepFil.Text, RepLin)
    End Sub

End Class
