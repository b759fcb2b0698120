Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Replaces a string in the text of every annotation of the current space (attributes of inserts included), matching
''' case or not, and tells how many objects changed.
''' </summary>
Public Class AnnFindReplace
    Private ObjKey As String = "AnnFndRep"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        FndTxt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "FndTxt", "")
        RepTxt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "RepTxt", "")
        MatCas.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "MatCas", False)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If FndTxt.Text = "" Then MsgBox("Find Text Missing!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FndTxt", FndTxt.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "RepTxt", RepTxt.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "MatCas", MatCas.Checked)
        ' Binary matches characters exactly. Text ignores case, so "abc" finds "ABC" only when
        ' Match Case is off.
        Dim CmpMth As CompareMethod = If(MatCas.Checked, CompareMethod.Binary, CompareMethod.Text)
        Dim ChgCnt As Integer = 0
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim TxtEnt As New List(Of Entity)
            ' All entities of the current space are gathered first: each that holds text, plus
            ' every attribute of block references. The edits follow in a second pass.
            For Each EntOid As ObjectId In SupExtEditor.ActSpc
                Dim WrkEnt As Entity = ThisTrx.GetObject(EntOid, OpenMode.ForWrite)
                If HasText(WrkEnt) Then TxtEnt.Add(WrkEnt)
                If TypeOf WrkEnt Is BlockReference Then
                    For Each AttOid As ObjectId In DirectCast(WrkEnt, BlockReference).AttributeCollection
                        TxtEnt.Add(ThisTrx.GetObject(AttOid, OpenMode.ForWrite))
                    Next
                End If
            Next
            For Each WrkEnt As Entity In TxtEnt
                Dim OldTxt As String = GetText(WrkEnt, True)
                ' An object counts once if the find text occurs in it at all. Replace then changes
                ' every occurrence (count -1) from position 1, so three hits in one note still add
                ' one.
                If InStr(1, OldTxt, FndTxt.Text, CmpMth) > 0 Then
                    SetText(WrkEnt, Replace(OldTxt, FndTxt.Text, RepTxt.Text, 1, -1, CmpMth))
                    ChgCnt += 1
                End If
            Next
            ThisTrx.Commit()
        End Using
        ' The result shows on the form, which stays open for another run.
        ResMsg.Text = ChgCnt & " Object(s) Changed"
    End Sub

End Class
