Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The groups of the drawing in a grid (name, description, selectable, object count): Delete drops the chosen groups
''' (their objects stay), OK writes the descriptions and selectable flags and erases the dropped groups.
''' </summary>
Public Class ObjGroupDia

    ''' <summary>
    ''' Ids of the rows removed by Delete are kept here, and nothing is erased until OK, so
    ''' cancelling the dialog leaves every group in place.
    ''' </summary>
    Private ReadOnly DelIds As New List(Of ObjectId)

    Private Sub ObjGroupDia_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim GrpDic As DBDictionary = Trx.GetObject(ActDbs.GroupDictionaryId, OpenMode.ForRead)
            For Each GrpEnt As DBDictionaryEntry In GrpDic
                Dim WrkGrp As Group = Trx.GetObject(GrpEnt.Value, OpenMode.ForRead)
                ' Each row's Tag keeps the group's id so that OK can reopen the group; the columns
                ' are name, description, selectable flag and entity count.
                GrpGrd.Rows(GrpGrd.Rows.Add(GrpEnt.Key, WrkGrp.Description, WrkGrp.Selectable, WrkGrp.GetAllEntityIds.Length)).Tag = GrpEnt.Value
            Next
            Trx.Commit()
        End Using
    End Sub

    Private Sub GrpDel_Click(sender As Object, e As EventArgs) Handles GrpDel.Click
        ' The selected rows are copied with ToList first, because removing rows while looping over
        ' SelectedRows would change that collection mid-loop.
        For Each GrpRow As DataGridViewRow In GrpGrd.SelectedRows.Cast(Of DataGridViewRow).ToList
            DelIds.Add(GrpRow.Tag)
            GrpGrd.Rows.Remove(GrpRow)
        Next
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' A cell still being edited is committed first, so its value is included in what gets
        ' written.
        GrpGrd.EndEdit()
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each GrpRow As DataGridViewRow In GrpGrd.Rows
                Dim WrkGrp As Group = Trx.GetObject(GrpRow.Tag, OpenMode.ForWrite)
                ' Only cells 1 and 2, the description and the selectable flag, are written back;
                ' the name and count columns are display only.
                WrkGrp.Description = CStr(GrpRow.Cells(1).Value)
                WrkGrp.Selectable = CBool(GrpRow.Cells(2).Value)
            Next
            For Each DelId As ObjectId In DelIds
                ' Deleted groups no longer have rows, so they are skipped by the loop above and
                ' are only erased here.
                Trx.GetObject(DelId, OpenMode.ForWrite).Erase()
            Next
            Trx.Commit()
        End Using
        DialogResult = DialogResult.OK
    End Sub

End Class
