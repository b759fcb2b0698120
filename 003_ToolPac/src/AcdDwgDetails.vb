''' <summary>
''' Shows one drawing file's details in this form. SetDrawing gets the file's data from DwgAllData
''' and copies its preview bitmap into the picture box, or shows the no-preview label instead. It
''' then fills the fields for version, size, write date and time, summary and statistics, and adds
''' each custom property as a name/value row in the grid. The load handler applies the dark theme
''' when DarkTheme reports one.
''' </summary>
Public Class AcdDwgDetails
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then SetDark(Me, AppUseBlu)
    End Sub

    Public Sub SetDrawing(DwgFil As String)
        ' A path that doesn't exist is ignored, and the form keeps its current contents.
        If IO.File.Exists(DwgFil) Then
            Me.Text = "Drawing Details" & " [" & DwgFil & "]"
            Dim DwgAllDat As DwgDataCls = DwgAllData(DwgFil, True)
            Dim DwgPrvBmp As Bitmap = DwgAllDat.PrvBmp

            If DwgPrvBmp IsNot Nothing Then
                Me.PreImg.SizeMode = PictureBoxSizeMode.CenterImage
                ' The preview is drawn into a new bitmap of the same size so the source can be
                ' disposed while the box keeps its own copy.
                Dim MirPicBox As New Bitmap(DwgPrvBmp.Width, DwgPrvBmp.Height)
                Dim PrvGfx As Graphics
                PrvGfx = Graphics.FromImage(MirPicBox)
                PrvGfx.DrawImage(DwgPrvBmp, 0, 0)
                DwgPrvBmp.Dispose()
                Me.PreImg.Image = MirPicBox
            Else
                Me.PreImg.Visible = False
                Me.NopLbl.Visible = True
            End If

            Me.FilVer.Text = DwgAllDat.VerInf.VerStr

            ' For example, 1,536,000 bytes / 1024 gives "1,500KB".
            Me.FilSiz.Text = Format(DwgAllDat.FilInf.Length / 1024, "###,###,###") & "KB"
            ' This expects the date of LastWriteTime to come first and end at the first space.
            Dim DatTim() As String = DwgAllDat.FilInf.LastWriteTime.ToString.Split(" ")
            Me.FilDat.Text = DatTim(0)
            Me.FilTim.Text = DwgAllDat.FilInf.LastWriteTime.ToLongTimeString
            Me.SumTit.Text = DwgAllDat.SumInf.Title
            Me.SumSub.Text = DwgAllDat.SumInf.Subject
            Me.SumAut.Text = DwgAllDat.SumInf.Author
            Me.SumKey.Text = DwgAllDat.SumInf.Keywords
            Me.SumCom.Text = DwgAllDat.SumInf.Comments
            Me.SumHyp.Text = DwgAllDat.SumInf.HyperlinkBase
            Me.StaCre.Text = DwgAllDat.SumInf.Created
            Me.StaMod.Text = DwgAllDat.SumInf.Modified
            Me.StaLas.Text = DwgAllDat.SumInf.LastSavedBy
            Me.StaRev.Text = DwgAllDat.SumInf.RevisionNumber
            Me.StaTot.Text = DwgAllDat.SumInf.TotalEditingTime
            If DwgAllDat.SumInf.Custom.Length > 0 Then
                For CusRow As Int16 = 0 To DwgAllDat.SumInf.Custom.Length - 1
                    ' The split is at "=", so only the text between the first and second "="
                    ' reaches the value column.
                    Dim CusRes() As String = DwgAllDat.SumInf.Custom(CusRow).Split("=")
                    Me.PrcGrd.Rows.Add(CusRes(0), CusRes(1))
                Next
            End If
        End If
    End Sub
End Class
