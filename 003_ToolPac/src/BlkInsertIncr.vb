Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Inserts a block at each point picked, the chosen attribute numbered from the start value: the value's trailing
''' number goes up by the increment each time, its width kept ("A09", "A10", ...), until Enter ends the picks.
''' </summary>
Public Class BlkInsertIncr
    Private ObjKey As String = "BlkInsInc"

    Public Sub New()
        InitializeComponent()
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each BlkNam As String In BlockList(ActDbs, False, False)
                If BlockRecByName(ActDbs, BlkNam, OpenMode.ForRead).HasAttributeDefinitions Then BlkLst.Items.Add(BlkNam)
            Next
        End Using
        BegVal.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "BegVal", "1")
        IncVal.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "IncVal", "1")
        If BlkLst.Items.Count > 0 Then BlkLst.SelectedIndex = 0
    End Sub

    Private Sub BlkLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BlkLst.SelectedIndexChanged
        TagLst.Items.Clear()
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            TagLst.Items.AddRange(BlockRecByName(ActDbs, BlkLst.Text, OpenMode.ForRead).TagList.ToArray)
        End Using
        If TagLst.Items.Count > 0 Then TagLst.SelectedIndex = 0
    End Sub

    ''' <summary>The value with its trailing number raised by the increment, as wide as before.</summary>
    Private Shared Function NextValue(ByVal CurVal As String, ByVal IncNum As Integer) As String
        Dim NumMat As Match = Regex.Match(CurVal, "\d+$")
        Return CurVal.Substring(0, NumMat.Index) & (CLng(NumMat.Value) + IncNum).ToString.PadLeft(NumMat.Length, "0"c)
    End Function

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim IncNum As Integer
        ' A start value without a trailing number, or an increment that is not whole, leaves the dialog open.
        If TagLst.SelectedIndex < 0 OrElse Not Regex.IsMatch(BegVal.Text, "\d$") OrElse Not Integer.TryParse(IncVal.Text, IncNum) Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "BegVal", BegVal.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "IncVal", IncVal.Text)
        Dim Edt As Editor = ActEdt()
        FormHide(Edt, Me, False)
        Dim AttVal As String = BegVal.Text
        Do
            Dim PntRes As PromptPointResult = Edt.GetPoint(New PromptPointOptions(vbLf & "Insertion point for " & TagLst.Text & "=" & AttVal & ":") With {.AllowNone = True})
            If PntRes.Status <> PromptStatus.OK Then Exit Do
            Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
                ActSpc.AddInsert(BlockRecByName(ActDbs, BlkLst.Text, OpenMode.ForRead), PntRes.Value, 1, 0, New Dictionary(Of String, String) From {{TagLst.Text, AttVal}})
                Trx.Commit()
            End Using
            AttVal = NextValue(AttVal, IncNum)
        Loop
        DialogResult = DialogResult.OK
    End Sub

End Class
