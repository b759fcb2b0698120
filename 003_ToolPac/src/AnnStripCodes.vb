Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Removes the ticked kinds of formatting codes from the selected MText and multileader text, keeping the words.
''' </summary>
Public Class AnnStripCodes
    Private ObjKey As String = "AnnStrCod"

    ' Per list entry: the code pattern and what takes its place (a stack keeps its parts around a slash).
    Private ReadOnly CodPat As String()() = {
        New String() {"\\[fF][^;]*;", ""}, New String() {"\\[cC]\d+;", ""}, New String() {"\\[HWTQ][^;]*;", ""},
        New String() {"\\A\d;", ""}, New String() {"\\[LlOoKk]", ""}, New String() {"\\S([^;]*?)[\^/#]([^;]*);", "$1/$2"},
        New String() {"\\P", " "}, New String() {"(?<!\\)[{}]", ""}}

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Dim ChkStr As String = GenRegistry.RegGetValue("ToolPac", ObjKey, "CodChk", "11111101")
        For i As Integer = 0 To CodLst.Items.Count - 1
            CodLst.SetItemChecked(i, i < ChkStr.Length AndAlso ChkStr(i) = "1"c)
        Next
    End Sub

    ''' <summary>The text with the codes of the ticked kinds removed.</summary>
    Private Function Strip(ByVal TxtStr As String) As String
        For Each i As Integer In CodLst.CheckedIndices
            TxtStr = Regex.Replace(TxtStr, CodPat(i)(0), CodPat(i)(1))
        Next
        Return TxtStr
    End Function

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        GenRegistry.RegPutValue("ToolPac", ObjKey, "CodChk", String.Concat(Enumerable.Range(0, CodLst.Items.Count).Select(Function(i) If(CodLst.GetItemChecked(i), "1", "0"))))
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "MTEXT,MULTILEADER")}))
        If SelRes.Status = PromptStatus.OK Then
            Dim ChgCnt As Integer = 0
            Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                    Dim WrkEnt As Entity = ThisTrx.GetObject(EntOid, OpenMode.ForWrite)
                    ' A multileader's text is a copy: it is stripped, then given back.
                    Dim WrkMtx As MText = If(TypeOf WrkEnt Is MLeader, DirectCast(WrkEnt, MLeader).MText, DirectCast(WrkEnt, MText))
                    Dim NewStr As String = Strip(WrkMtx.Contents)
                    If NewStr = WrkMtx.Contents Then Continue For
                    WrkMtx.Contents = NewStr
                    If TypeOf WrkEnt Is MLeader Then DirectCast(WrkEnt, MLeader).MText = WrkMtx
                    ChgCnt += 1
                Next
                ThisTrx.Commit()
            End Using
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & ChgCnt & " Object(s) Stripped")
        End If
        Close()
    End Sub

End Class
