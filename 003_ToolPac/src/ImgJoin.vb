Imports System.IO

''' <summary>
''' Joins the listed image files, in list order, into one output image: side by side (tops aligned) or stacked (left
''' edges aligned).
''' </summary>
Public Class ImgJoin
    ''' <summary>
    ''' Registry key under "ToolPac" for the join direction.
    ''' </summary>
    Private ObjKey As String = "ImgJoiMul"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        JoiDir.Items.AddRange({"Horizontal", "Vertical"})
        ' In Accept, any direction text other than "Horizontal" joins vertically.
        JoiDir.SelectedItem = GenRegistry.RegGetValue("ToolPac", ObjKey, "JoiDir", "Horizontal")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "JoiDir", JoiDir.Text)
    End Sub

    Private Sub FilAdd_Click(sender As Object, e As EventArgs) Handles FilAdd.Click
        Using FilDlg As New OpenFileDialog With {.Filter = GenImage.ImageFilters, .Multiselect = True, .Title = "Select Images"}
            If FilDlg.ShowDialog = DialogResult.OK Then FilLst.Items.AddRange(FilDlg.FileNames)
        End Using
    End Sub

    Private Sub SavBrw_Click(sender As Object, e As EventArgs) Handles SavBrw.Click
        Using FilDlg As New SaveFileDialog With {.Filter = GenImage.ImageFilters, .Title = "Save Joined Image"}
            If FilDlg.ShowDialog = DialogResult.OK Then SavFil.Text = FilDlg.FileName
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Only the number of entries and the output name are checked; the listed files are not.
        If FilLst.Items.Count < 2 OrElse SavFil.Text.Trim = "" Then MsgBox("Two Images and an Output File Needed!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' All the images are loaded first, because the output size depends on all of them.
        Dim ImgLst As List(Of Bitmap) = FilLst.Items.Cast(Of String).Select(Function(ImgFil) GenImage.LoadByStream(ImgFil)).ToList
        Dim IsHor As Boolean = JoiDir.Text = "Horizontal"
        ' Side by side, widths add and the tallest height is taken; stacked, the reverse. Images
        ' of 100x50 and 80x70 give 180x70 horizontally and 100x120 vertically.
        Dim JoiWid As Integer = If(IsHor, ImgLst.Sum(Function(ImgBmp) ImgBmp.Width), ImgLst.Max(Function(ImgBmp) ImgBmp.Width))
        Dim JoiHgt As Integer = If(IsHor, ImgLst.Max(Function(ImgBmp) ImgBmp.Height), ImgLst.Sum(Function(ImgBmp) ImgBmp.Height))
        Using JoiBmp As New Bitmap(JoiWid, JoiHgt), JoiGph As Graphics = Graphics.FromImage(JoiBmp)
            Dim PosVal As Integer = 0
            For Each ImgBmp As Bitmap In ImgLst
                ' Drawing into a rectangle of the image's own pixel size keeps differing
                ' resolutions from rescaling it. Parts of the output that no image covers stay
                ' transparent.
                JoiGph.DrawImage(ImgBmp, New Rectangle(If(IsHor, PosVal, 0), If(IsHor, 0, PosVal), ImgBmp.Width, ImgBmp.Height))
                PosVal += If(IsHor, ImgBmp.Width, ImgBmp.Height)
                ' Each source is disposed once drawn. ImgLst.Count stays valid for the message
                ' below.
                ImgBmp.Dispose()
            Next
            GenImage.SaveByStream(JoiBmp, SavFil.Text)
        End Using
        ResMsg.Text = ImgLst.Count & " Images Joined, " & JoiWid & "x" & JoiHgt
    End Sub

End Class
