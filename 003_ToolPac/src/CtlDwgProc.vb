''' <summary>
''' The drawing files a batch dialog works through. PrcLst holds one row per file: its path, then
''' the size before and after and the status that the dialog fills in as it runs.
''' </summary>
Public Class CtlDwgProc

    Private Sub PrcAdd_Click(sender As Object, e As EventArgs) Handles PrcAdd.Click
        Using FilDlg As New OpenFileDialog With {.Filter = "Drawing Files (*.dwg)|*.dwg|All Files (*.*)|*.*", .Multiselect = True, .Title = "Select Drawings"}
            If FilDlg.ShowDialog(Me) <> DialogResult.OK Then Return
            ' A file already listed is not added twice.
            For Each DwgNam As String In FilDlg.FileNames
                If Not PrcLst.Rows.Cast(Of DataGridViewRow).Any(Function(WrkRow) String.Equals(CStr(WrkRow.Cells(0).Value), DwgNam, StringComparison.OrdinalIgnoreCase)) Then PrcLst.Rows.Add(DwgNam)
            Next
        End Using
    End Sub

    Private Sub PrcDel_Click(sender As Object, e As EventArgs) Handles PrcDel.Click
        For Each WrkRow As DataGridViewRow In PrcLst.SelectedRows
            PrcLst.Rows.Remove(WrkRow)
        Next
    End Sub

    Private Sub PrcClr_Click(sender As Object, e As EventArgs) Handles PrcClr.Click
        PrcLst.Rows.Clear()
    End Sub

End Class
