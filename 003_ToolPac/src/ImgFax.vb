Imports System.Drawing.Imaging
Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Inserts a page of a received fax (a TIFF file of one or more pages): the page is written beside the fax as
''' "name Page n.png" and attached at the insertion point, the given width wide.
''' </summary>
Public Class ImgFax
    ''' <summary>
    ''' Registry key under "ToolPac" for the width and insertion point entries.
    ''' </summary>
    Private ObjKey As String = "ImgFaxIns"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' The defaults are width 8.5 and point "0,0".
        ImgWid.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "ImgWid", "8.5")
        InsPnt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "InsPnt", "0,0")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ImgWid", ImgWid.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "InsPnt", InsPnt.Text)
    End Sub

    Private Sub SrcBrw_Click(sender As Object, e As EventArgs) Handles SrcBrw.Click
        Using FilDlg As New OpenFileDialog With {.Filter = "Fax Documents (*.tif)|*.tif;*.tiff", .Title = "Select Fax"}
            If FilDlg.ShowDialog = DialogResult.OK Then SrcFil.Text = FilDlg.FileName
        End Using
    End Sub

    ''' <summary>A named fax fills the page list, the first page chosen.</summary>
    Private Sub SrcFil_TextChanged(sender As Object, e As EventArgs) Handles SrcFil.TextChanged
        ' The list is cleared on every edit of the name. A name that is not a file therefore
        ' leaves it empty, and Accept refuses.
        PagNum.Items.Clear()
        If Not File.Exists(SrcFil.Text) Then Exit Sub
        ' The fax is read into memory first, so the image does not keep the file open. Pages are
        ' listed as 1-based numbers.
        Using FaxImg As System.Drawing.Image = System.Drawing.Image.FromStream(New MemoryStream(File.ReadAllBytes(SrcFil.Text)))
            For PagIdx As Integer = 1 To FaxImg.GetFrameCount(FrameDimension.Page) : PagNum.Items.Add(PagIdx) : Next
        End Using
        PagNum.SelectedIndex = 0
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim WidVal As Double = Val(ImgWid.Text)
        ' Val gives 0 for a width that is not a number, and the check rejects it.
        If PagNum.SelectedIndex < 0 OrElse WidVal <= 0 Then MsgBox("Fax Page and Width Needed!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' Appending ",0" makes sure there are at least two parts. "5" gives (5,0), "3,4" gives
        ' (3,4) with the extra part ignored, and an empty field gives (0,0) because Val("") is 0.
        Dim PntVal() As String = (InsPnt.Text & ",0").Split(","c)
        ' For "Plan.tif" and page 2 this is "Plan Page 2.png" in the fax's folder.
        Dim PagFil As String = Path.Combine(Path.GetDirectoryName(SrcFil.Text), Path.GetFileNameWithoutExtension(SrcFil.Text) & " Page " & PagNum.Text & ".png")
        Using FaxImg As System.Drawing.Image = System.Drawing.Image.FromStream(New MemoryStream(File.ReadAllBytes(SrcFil.Text)))
            ' The frame index is the zero-based SelectedIndex, while the item text shown is
            ' one-based.
            FaxImg.SelectActiveFrame(FrameDimension.Page, PagNum.SelectedIndex)
            ' Copying into a new Bitmap keeps only the active frame, so the PNG holds a single
            ' page.
            Using PagBmp As New Bitmap(FaxImg)
                GenImage.SaveByStream(PagBmp, PagFil)
            End Using
        End Using
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            SupExtBlockRec.AddImage(SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite), SupExtDatabase.ImageLoad(SupExtDatabase.ActDbs(), PagFil, ""), _
                New Point3d(Val(PntVal(0)), Val(PntVal(1)), 0), WidVal)
            ActTra.Commit()
        End Using
        DialogResult = DialogResult.OK
    End Sub

End Class
