Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Reads the characters in a window of a picked image with the tesseract OCR program: Extract asks for the image and
''' the window and shows the text found, which can be edited; Insert places it as MText at the window's upper left
''' corner, one line of text a paragraph, and closes.
''' </summary>
Public Class ImgCharExtract
    ''' <summary>
    ''' Upper left corner of the last window picked. Extract sets it and Insert reads it, so Insert
    ''' before any Extract places the text at (0,0,0).
    ''' </summary>
    Private InsPnt As Point3d

    Public Sub New()
        InitializeComponent()
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    ''' <summary>
    ''' Cancelling any of the three prompts leaves the form and the text as they were.
    ''' </summary>
    Private Sub OcrRun_Click(sender As Object, e As EventArgs) Handles OcrRun.Click
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Image: ")
        EntOpt.SetRejectMessage(vbLf & "DS> Selection Error !")
        EntOpt.AddAllowedClass(GetType(RasterImage), True)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PntRes As PromptPointResult = SupExtEditor.ActEdt().GetPoint(New PromptPointOptions(vbLf & "DS> First Corner: "))
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim CrnRes As PromptPointResult = SupExtEditor.ActEdt().GetCorner(New PromptCornerOptions(vbLf & "DS> Other Corner: ", PntRes.Value))
        If CrnRes.Status <> PromptStatus.OK Then Exit Sub
        ' Extents3d orders the two corners whatever way they were picked. For corners (5,2) and
        ' (1,7) it gives min (1,2) and max (5,7), so InsPnt becomes (1,7).
        Dim WndExt As New Extents3d
        WndExt.AddPoint(PntRes.Value)
        WndExt.AddPoint(CrnRes.Value)
        InsPnt = New Point3d(WndExt.MinPoint.X, WndExt.MaxPoint.Y, 0)
        ' The same temporary name is used on every run and the file is deleted afterwards.
        Dim TmpFil As String = Path.Combine(Path.GetTempPath(), "ocrwindow.png")
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            ' The transaction only reads the image, so it ends without a commit.
            SupExtRasterRef.SaveRegion(ActTra.GetObject(EntRes.ObjectId, OpenMode.ForRead), WndExt, TmpFil, True)
        End Using
        Try
            ' The "stdout" argument makes tesseract print the text instead of writing a file. The
            ' output is read to its end before WaitForExit, so a full pipe cannot hold up the
            ' wait.
            Using OcrPro As Process = Process.Start(New ProcessStartInfo("tesseract", """" & TmpFil & """ stdout") With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True})
                ' Line feeds become CR LF so that the text box shows tesseract's separate lines.
                OcrTxt.Text = OcrPro.StandardOutput.ReadToEnd().Trim().Replace(vbLf, vbCrLf)
                OcrPro.WaitForExit()
            End Using
        Catch ex As ComponentModel.Win32Exception
            MsgBox("The OCR program (tesseract) cannot be started.", MsgBoxStyle.Exclamation, "Image Character Extract")
        End Try
        ' The window file is removed whether or not the OCR ran.
        File.Delete(TmpFil)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' With no text, nothing is inserted and the form stays open.
        If Not GenStrings.IsValid(OcrTxt.Text) Then Exit Sub
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            Dim NewTxt As New MText
            NewTxt.SetDatabaseDefaults()
            NewTxt.Attachment = AttachmentPoint.TopLeft
            NewTxt.Location = InsPnt
            ' \P is the MText paragraph break, so each line of the text box becomes one paragraph.
            NewTxt.Contents = String.Join("\P", OcrTxt.Lines)
            SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite).AppendEntity(NewTxt)
            ActTra.AddNewlyCreatedDBObject(NewTxt, True)
            ActTra.Commit()
        End Using
        ' Setting DialogResult closes the modal form.
        DialogResult = DialogResult.OK
    End Sub

End Class
