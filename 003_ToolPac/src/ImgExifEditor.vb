Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text

''' <summary>
''' Shows and edits the text (ASCII) EXIF tags of an image file; Save writes the values into the file's EXIF.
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

    ''' <summary>Each tag goes into the file's first EXIF directory (an empty value removes it); the picture is not re-encoded.</summary>
    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not File.Exists(SrcFil.Text) Then MsgBox("Image File Missing!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Using ImgFil As TagLib.File = TagLib.File.Create(SrcFil.Text)
            Dim ExfTag As TagLib.IFD.IFDTag = ImgFil.GetTag(TagLib.TagTypes.TiffIFD, True)
            For Each TagRow As DataGridViewRow In TagGrd.Rows
                Dim TagId As UShort = TagIds(CStr(TagRow.Cells(0).Value))
                Dim TagVal As String = Convert.ToString(TagRow.Cells(1).Value)
                If TagVal = "" Then ExfTag.Structure.RemoveTag(0, TagId) Else ExfTag.Structure.SetEntry(0, New TagLib.IFD.Entries.StringIFDEntry(TagId, TagVal))
            Next
            ImgFil.Save()
        End Using
        ResMsg.Text = "Tags Saved"
    End Sub

End Class
