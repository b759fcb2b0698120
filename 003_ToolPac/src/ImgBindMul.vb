Imports System.IO

''' <summary>
''' Binds each listed image file into a block of pixel squares named after the file; names already defined are
''' passed over.
''' </summary>
Public Class ImgBindMul

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub FilAdd_Click(sender As Object, e As EventArgs) Handles FilAdd.Click
        Using FilDlg As New OpenFileDialog With {.Filter = GenImage.ImageFilters, .Multiselect = True, .Title = "Select Images"}
            If FilDlg.ShowDialog = DialogResult.OK Then FilLst.Items.AddRange(FilDlg.FileNames)
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim BlkCnt As Integer = 0
        For Each ImgFil As String In FilLst.Items
            If File.Exists(ImgFil) AndAlso ImgBindSng.MakeBlock(ImgFil, Path.GetFileNameWithoutExtension(ImgFil)) Then BlkCnt += 1
        Next
        ResMsg.Text = BlkCnt & " Block(s) Defined"
    End Sub

End Class
