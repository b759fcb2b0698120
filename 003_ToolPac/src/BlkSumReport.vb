Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Summary of the drawing's blocks: for each definition the number of its inserts (in every space and in other
''' blocks) and of its attributes; Save writes the table to the report file as comma separated lines.
''' </summary>
Public Class BlkSumReport
    Private ObjKey As String = "BlkSumRep"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        RepFil.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "RepFil", "")
        For Each BlkNam As String In SupExtDatabase.BlockList(SupExtDatabase.ActDbs, False, True)
            Dim BlkRec As BlockTableRecord = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlkNam, OpenMode.ForRead)
            SumGrd.Rows.Add(BlkNam, BlkRec.GetBlockReferenceIds(True, False).Count, BlkRec.TagList.Count)
        Next
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not GenStrings.IsValid(RepFil.Text) Then MsgBox("No Report File!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "RepFil", RepFil.Text)
        Dim RepLin As New List(Of String) From {"Block,Inserts,Attributes"}
        For Each WrkRow As DataGridViewRow In SumGrd.Rows
            RepLin.Add(String.Join(",", WrkRow.Cells.Cast(Of DataGridViewCell).Select(Function(WrkCel) CStr(WrkCel.Value))))
        Next
        File.WriteAllLines(RepFil.Text, RepLin)
        DialogResult = DialogResult.OK
    End Sub

End Class
