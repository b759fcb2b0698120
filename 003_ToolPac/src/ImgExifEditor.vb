Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text

''' <summary>
''' Shows and edits the text (ASCII) EXIF tags of an image file; Save writes the changed values into the file as
''' image property items, in the file's own format.
''' </summary>
Public Class ImgExifEditor
    Private ReadOnly TagIds As New Dictionary(Of String, Integer) From {{"Description", &H10E}, {"Make", &H10F}, {"Model", &H110},
        {"Software", &H131}, {"Date Time", &H132}, {"Artist", &H13B}, {"Copyright", &H8298}}

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        For Each TagNam As String In TagIds.Keys : TagGrd.Rows.Add(TagNam, "") : Next
    End Sub

    Private Sub SrcBrw_Click(sender As Object, e As EventArgs) Handles SrcBrw.Click
        Using FilDlg As New OpenFileDialog With {.Filter = "Image Files (*.jpg;*.tif)|*.jpg;*.jpeg;*.tif;*.tiff", .Title = "Select Image"}
            If FilDlg.ShowDialog = DialogResult.OK Then SrcFil.Text = FilDlg.FileName
        End Using
    End Sub

    ''' <summary>A named file fills the values of its tags; tags it lacks stay empty.</summary>
    Private Sub SrcFil_TextChanged(sender As Object, e As EventArgs) Handles SrcFil.TextChanged
        ResMsg.Text = ""
        For Each TagRow As DataGridViewRow In TagGrd.Rows : TagRow.Cells(1).Value = "" : Next
        If Not File.Exists(SrcFil.Text) Then Exit Sub
        ' Read from the file itself: an image read from a stream comes without its property items on Mono.
        Using SrcImg As Image = Image.FromFile(SrcFil.Text)
            For Each TagRow As DataGridViewRow In TagGrd.Rows
                Dim PrpItm As PropertyItem = SrcImg.PropertyItems.FirstOrDefault(Function(WrkItm) WrkItm.Id = TagIds(CStr(TagRow.Cells(0).Value)))
                If PrpItm IsNot Nothing Then TagRow.Cells(1).Value = Encoding.ASCII.GetString(PrpItm.Value).TrimEnd(ChrW(0))
            Next
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not File.Exists(SrcFil.Text) Then MsgBox("Image File Missing!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Dim MemStr As New MemoryStream
        Using SrcImg As Image = Image.FromFile(SrcFil.Text)
            For Each TagRow As DataGridViewRow In TagGrd.Rows
                ' PropertyItem has no public constructor, so a blank one is made and filled.
                Dim PrpItm As PropertyItem = FormatterServices.GetUninitializedObject(GetType(PropertyItem))
                PrpItm.Id = TagIds(CStr(TagRow.Cells(0).Value))
                PrpItm.Type = 2
                PrpItm.Value = Encoding.ASCII.GetBytes(Convert.ToString(TagRow.Cells(1).Value) & ChrW(0))
                PrpItm.Len = PrpItm.Value.Length
                SrcImg.SetPropertyItem(PrpItm)
            Next
            SrcImg.Save(MemStr, SrcImg.RawFormat)
        End Using
        File.WriteAllBytes(SrcFil.Text, MemStr.ToArray)
        ResMsg.Text = "Tags Saved"
    End Sub

End Class
