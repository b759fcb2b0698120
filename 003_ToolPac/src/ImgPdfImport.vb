Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports UglyToad.PdfPig

''' <summary>
''' Imports the pictures of one page of a PDF file as images: each is written beside the PDF as name-page-number.png
''' and attached where it lies on the page, the page's lower left corner at the drawing's origin and one drawing unit
''' per inch (72 PDF points), as the PDF underlay command places pages. Pictures PdfPig cannot give as PNG (JPEG and
''' other coded ones) are counted as skipped.
''' </summary>
Public Class ImgPdfImport

    Public Sub New()
        InitializeComponent()
        FilNam.Text = GenRegistry.RegGetValue("ToolPac", "ImgPdfImp", "FilNam", "")
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub FilSel_Click(sender As Object, e As EventArgs) Handles FilSel.Click
        Using FilDia As New OpenFileDialog With {.Filter = "PDF Files (*.pdf)|*.pdf", .Title = "Select PDF File"}
            If FilDia.ShowDialog() = DialogResult.OK Then FilNam.Text = FilDia.FileName
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not File.Exists(FilNam.Text) Then
            MsgBox("Cannot Find PDF File", MsgBoxStyle.Exclamation, "PDF Image Import")
            Exit Sub
        End If
        GenRegistry.RegPutValue("ToolPac", "ImgPdfImp", "FilNam", FilNam.Text)
        Dim ImgCnt As Integer = 0, SkpCnt As Integer = 0
        Using PdfDoc As PdfDocument = PdfDocument.Open(FilNam.Text), ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
            Dim PagNbr As Integer = Math.Min(PagNum.Value, PdfDoc.NumberOfPages)
            For Each PdfImg As Content.IPdfImage In PdfDoc.GetPage(PagNbr).GetImages()
                Dim PngByt As Byte() = Nothing
                If Not PdfImg.TryGetPng(PngByt) Then SkpCnt += 1 : Continue For
                ImgCnt += 1
                Dim ImgFil As String = Path.Combine(Path.GetDirectoryName(FilNam.Text), Path.GetFileNameWithoutExtension(FilNam.Text) & "-" & PagNbr & "-" & ImgCnt & ".png")
                File.WriteAllBytes(ImgFil, PngByt)
                Dim ImgDef As RasterImageDef = SupExtDatabase.ImageLoad(SupExtDatabase.ActDbs(), ImgFil, "")
                Dim ImgBox As Core.PdfRectangle = PdfImg.BoundingBox
                Dim ImgRef As New RasterImage With {.ImageDefId = ImgDef.ObjectId, _
                    .Orientation = New CoordinateSystem3d(New Point3d(ImgBox.Left / 72, ImgBox.Bottom / 72, 0), New Vector3d(ImgBox.Width / 72, 0, 0), New Vector3d(0, ImgBox.Height / 72, 0))}
                ImgRef.SetDatabaseDefaults()
                MdlSpc.AppendEntity(ImgRef)
                ActTra.AddNewlyCreatedDBObject(ImgRef, True)
                ImgRef.AssociateRasterDef(ImgDef)
            Next
            ActTra.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Total of (" & ImgCnt & ") images imported, (" & SkpCnt & ") skipped.", True)
        DialogResult = DialogResult.OK
    End Sub

End Class
