Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Edits the hyperlink of objects: Select picks them in the drawing and shows the link of the first one; OK gives each
''' of them the link in the boxes (a file, folder or web address and its description), or removes their links when the
''' address is empty.
''' </summary>
Public Class ObjHyperEdit

    Private SelIds As ObjectId() = {}

    Private Sub HypSel_Click(sender As Object, e As EventArgs) Handles HypSel.Click
        FormHide(ActEdt, Me, False)
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection()
        If SelRes.Status = PromptStatus.OK Then
            SelIds = SelRes.Value.GetObjectIds
            Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim SelEnt As Entity = Trx.GetObject(SelIds(0), OpenMode.ForRead)
                HypNam.Text = If(SelEnt.Hyperlinks.Count > 0, SelEnt.Hyperlinks(0).Name, "")
                HypDsc.Text = If(SelEnt.Hyperlinks.Count > 0, SelEnt.Hyperlinks(0).Description, "")
                Trx.Commit()
            End Using
        End If
        HypCnt.Text = SelIds.Length & " selected"
        Accept.Enabled = SelIds.Length > 0
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each SelId As ObjectId In SelIds
                Dim SelEnt As Entity = Trx.GetObject(SelId, OpenMode.ForWrite)
                While SelEnt.Hyperlinks.Count > 0 : SelEnt.Hyperlinks.RemoveAt(0) : End While
                If HypNam.Text.Trim <> "" Then SelEnt.Hyperlinks.Add(New HyperLink With {.Name = HypNam.Text.Trim, .Description = HypDsc.Text})
            Next
            Trx.Commit()
        End Using
        DialogResult = DialogResult.OK
    End Sub

End Class
