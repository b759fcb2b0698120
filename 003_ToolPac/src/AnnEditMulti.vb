Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Edits the text of several annotations at once: Select lists the selected objects (attributes by the tags chosen) a
''' row each, their text editable; OK writes back the texts that changed.
''' </summary>
Public Class AnnEditMulti

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub SelBtn_Click(sender As Object, e As EventArgs) Handles SelBtn.Click
        Opacity = 0
        Dim EntIds As List(Of ObjectId) = AnnCmdUtils.SelectAnnotation()
        Opacity = 1
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In EntIds
                Dim WrkEnt As Entity = ThisTrx.GetObject(EntOid, OpenMode.ForRead)
                Dim RowIdx As Integer = TxtGrd.Rows.Add(WrkEnt.GetType.Name, GetText(WrkEnt, True))
                TxtGrd.Rows(RowIdx).Tag = EntOid
            Next
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        TxtGrd.EndEdit()
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each WrkRow As DataGridViewRow In TxtGrd.Rows
                Dim WrkEnt As Entity = ThisTrx.GetObject(WrkRow.Tag, OpenMode.ForWrite)
                Dim NewTxt As String = Convert.ToString(WrkRow.Cells(1).Value)
                If NewTxt <> GetText(WrkEnt, True) Then SetText(WrkEnt, NewTxt)
            Next
            ThisTrx.Commit()
        End Using
        Close()
    End Sub

End Class
