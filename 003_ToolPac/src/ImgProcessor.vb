Imports System.IO

''' <summary>
''' Applies one process to each listed image file and writes the result beside it under a new time-stamped name;
''' the source files stay as they are.
''' </summary>
Public Class ImgProcessor
    ''' <summary>
    ''' Registry key under "ToolPac" for the chosen process.
    ''' </summary>
    Private ObjKey As String = "ImgBatPrc"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' These names must match the cases in Accept. A stored name that matches no case leads to
        ' a file saved unchanged.
        PrcTyp.Items.AddRange({"Autocrop", "Edges", "Grayscale", "Horizontal", "Mono", "Negative", "Sepia", "Transparent", "Vertical"})
        PrcTyp.SelectedItem = GenRegistry.RegGetValue("ToolPac", ObjKey, "PrcTyp", "Grayscale")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "PrcTyp", PrcTyp.Text)
    End Sub

    Private Sub FilAdd_Click(sender As Object, e As EventArgs) Handles FilAdd.Click
        Using FilDlg As New OpenFileDialog With {.Filter = GenImage.ImageFilters, .Multiselect = True, .Title = "Select Images"}
            If FilDlg.ShowDialog = DialogResult.OK Then FilLst.Items.AddRange(FilDlg.FileNames)
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim PrcCnt As Integer = 0
        ' Missing files are skipped and left out of the count.
        For Each ImgFil As String In FilLst.Items
            If Not File.Exists(ImgFil) Then Continue For
            Dim ImgBmp As Bitmap = GenImage.LoadByStream(ImgFil)
            Select Case PrcTyp.Text
                ' Each case works on ImgBmp itself and nothing is returned, so the bitmap saved
                ' below carries the change. Horizontal mirrors left to right and Vertical top to
                ' bottom.
                Case "Autocrop" : GenImage.AutoCrop(ImgBmp)
                Case "Edges" : GenImage.EdgeDetect(ImgBmp)
                Case "Grayscale" : GenImage.GrayScale(ImgBmp)
                Case "Horizontal" : ImgBmp.RotateFlip(RotateFlipType.RotateNoneFlipX)
                Case "Mono" : GenImage.BlackWhite(ImgBmp, 0.5)
                Case "Negative" : GenImage.Negative(ImgBmp)
                Case "Sepia" : GenImage.SepiaTone(ImgBmp)
                Case "Transparent" : GenImage.Transparent(ImgBmp)
                Case "Vertical" : ImgBmp.RotateFlip(RotateFlipType.RotateNoneFlipY)
            End Select
            GenImage.SaveByStream(ImgBmp, ImgCmdUtils.NewImageName(ImgFil))
            ' Each bitmap is disposed before the next file is loaded.
            ImgBmp.Dispose()
            PrcCnt += 1
        Next
        ResMsg.Text = PrcCnt & " File(s) Processed"
    End Sub

End Class
