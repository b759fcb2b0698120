Imports System.IO

''' <summary>
''' The block data links (see BlkCmdUtils): Add ties the block to the file and table chosen above the list, in
''' place of the block's former link; Remove drops the selected links; OK keeps the list.
''' </summary>
Public Class BlkDataLinkMgr

    Public Sub New()
        InitializeComponent()
        BlkLst.Items.AddRange(BlockList(ActDbs, False, False).ToArray)
        For Each LnkArr As String() In BlkCmdUtils.LinkList()
            LnkLst.Items.Add(New ListViewItem(LnkArr))
        Next
    End Sub

    Private Sub FilBrw_Click(sender As Object, e As EventArgs) Handles FilBrw.Click
        Using FilDlg As New OpenFileDialog With {.Filter = GenDatabase.DbExtFilter, .Title = "Select Data Source", .CheckFileExists = False}
            If FilDlg.ShowDialog = DialogResult.OK Then FilNam.Text = FilDlg.FileName
        End Using
    End Sub

    ''' <summary>An existing file lists its tables; for a new one the table is typed.</summary>
    Private Sub FilNam_TextChanged(sender As Object, e As EventArgs) Handles FilNam.TextChanged
        TblLst.Items.Clear()
        If File.Exists(FilNam.Text) Then TblLst.Items.AddRange(GenDatabase.DbGetTableList(FilNam.Text).ToArray)
        If TblLst.Items.Count > 0 Then TblLst.SelectedIndex = 0
    End Sub

    Private Sub LnkAdd_Click(sender As Object, e As EventArgs) Handles LnkAdd.Click
        If BlkLst.SelectedIndex < 0 OrElse Not GenStrings.IsValid(FilNam.Text) OrElse Not GenStrings.IsValid(TblLst.Text) Then Exit Sub
        For Each LnkItm As ListViewItem In LnkLst.Items.Cast(Of ListViewItem).Where(Function(WrkItm) WrkItm.Text = BlkLst.Text).ToList
            LnkLst.Items.Remove(LnkItm)
        Next
        LnkLst.Items.Add(New ListViewItem({BlkLst.Text, FilNam.Text, TblLst.Text}))
    End Sub

    Private Sub LnkDel_Click(sender As Object, e As EventArgs) Handles LnkDel.Click
        For Each LnkItm As ListViewItem In LnkLst.SelectedItems.Cast(Of ListViewItem).ToList
            LnkLst.Items.Remove(LnkItm)
        Next
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        BlkCmdUtils.LinkSave(LnkLst.Items.Cast(Of ListViewItem).Select(Function(LnkItm) LnkItm.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(SubItm) SubItm.Text).ToArray))
        DialogResult = DialogResult.OK
    End Sub

End Class
