Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Attaches the listed image files to model space in a row, left to right from the insertion point, each image the
''' given width with its own aspect.
''' </summary>
Public Class ImgAttach
    ''' <summary>
    ''' Registry key under "ToolPac" for this dialog's saved width and insertion point; the load
    ''' handler reads it and the closing handler writes it.
    ''' </summary>
    Private ObjKey As String = "ImgAttFil"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' The last width and point come back as raw text, with "1" and "0,0" on first use; they
        ' are checked only when Accept is pressed.
        ImgWid.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "ImgWid", "1")
        InsPnt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "InsPnt", "0,0")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The fields are saved on every close, including cancel, so even text that Accept rejected
        ' comes back next time.
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ImgWid", ImgWid.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "InsPnt", InsPnt.Text)
    End Sub

    Private Sub FilAdd_Click(sender As Object, e As EventArgs) Handles FilAdd.Click
        Using FilDlg As New OpenFileDialog With {.Filter = GenImage.ImageFilters, .Multiselect = True, .Title = "Select Images"}
            If FilDlg.ShowDialog = DialogResult.OK Then FilLst.Items.AddRange(FilDlg.FileNames)
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Val reads the leading number and gives 0 for text that does not start with one, so a
        ' non-numeric width fails the check below.
        Dim WidVal As Double = Val(ImgWid.Text)
        If FilLst.Items.Count = 0 OrElse WidVal <= 0 Then MsgBox("Image Files and Width Needed!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' Appending ",0" makes sure there is a Y part: "5" becomes "5,0", giving Y 0, while "5,7"
        ' becomes "5,7,0" and the extra part is ignored.
        Dim PntVal() As String = (InsPnt.Text & ",0").Split(","c)
        Dim InsX As Double = Val(PntVal(0)), InsY As Double = Val(PntVal(1))
        Dim ImgCnt As Integer = 0
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            Dim BlkTblRcd As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
            ' Each image is placed with its left edge where the previous one ended: width 2 from
            ' 0,0 puts images at X 0, 2 and 4, all at the same Y.
            For Each ImgFil As String In FilLst.Items
                ' A missing file is skipped without moving X, so it leaves no gap.
                If Not File.Exists(ImgFil) Then Continue For
                SupExtBlockRec.AddImage(BlkTblRcd, SupExtDatabase.ImageLoad(SupExtDatabase.ActDbs(), ImgFil, ""), New Point3d(InsX, InsY, 0), WidVal)
                InsX += WidVal
                ImgCnt += 1
            Next
            ActTra.Commit()
        End Using
        ' The count includes only the files that were found and attached.
        ResMsg.Text = ImgCnt & " Image(s) Attached"
    End Sub

End Class
