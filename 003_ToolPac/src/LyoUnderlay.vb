Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Layouts from a PDF: each checked page of the chosen PDF becomes a new layout, named after the file and page
''' ("plan - 2"), holding that page as an underlay at the origin of its paper space. A name in use is skipped.
''' </summary>
Public Class LyoUnderlay

    Private Sub PdfBrw_Click(sender As Object, e As EventArgs) Handles PdfBrw.Click
        Using FilDia As New OpenFileDialog With {.Filter = "PDF Files (*.pdf)|*.pdf", .Title = "Select PDF File"}
            If FilDia.ShowDialog(Me) = DialogResult.OK Then PdfFil.Text = FilDia.FileName
        End Using
    End Sub

    ' The pages of the named PDF, all checked.
    Private Sub PdfFil_TextChanged(sender As Object, e As EventArgs) Handles PdfFil.TextChanged
        PagLst.Items.Clear()
        If Not File.Exists(PdfFil.Text) Then Exit Sub
        Using PdfDoc As UglyToad.PdfPig.PdfDocument = UglyToad.PdfPig.PdfDocument.Open(PdfFil.Text)
            For PagIdx As Integer = 1 To PdfDoc.NumberOfPages
                PagLst.Items.Add(Path.GetFileNameWithoutExtension(PdfFil.Text) & " - " & PagIdx, True)
            Next
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If PagLst.CheckedIndices.Count = 0 Then
            MsgBox("No PDF Pages Selected", MsgBoxStyle.Exclamation, Text) : Exit Sub
        End If
        Dim LyoCnt As Integer = 0
        Using ActTra As Transaction = ActDbs().TransactionManager.StartTransaction
            Dim LyoNms As List(Of String) = LyoCmdUtils.LayoutNames(True)
            For Each PagIdx As Integer In PagLst.CheckedIndices
                Dim LyoNam As String = CStr(PagLst.Items(PagIdx))
                If LyoNms.Contains(LyoNam, StringComparer.OrdinalIgnoreCase) Then Continue For
                Dim DefOid As ObjectId = ImpCmdUtils.PdfPageDef(ActTra, LyoNam, PdfFil.Text, PagIdx + 1)
                Dim LyoObj As Layout = ActTra.GetObject(LayoutManager.Current.CreateLayout(LyoNam), OpenMode.ForRead)
                Dim PapSpc As BlockTableRecord = ActTra.GetObject(LyoObj.BlockTableRecordId, OpenMode.ForWrite)
                Dim NewRef As New PdfReference With {.DefinitionId = DefOid}
                NewRef.SetDatabaseDefaults()
                PapSpc.AppendEntity(NewRef)
                ActTra.AddNewlyCreatedDBObject(NewRef, True)
                LyoCnt += 1
            Next
            ActTra.Commit()
        End Using
        EchoString(ActEdt(), "DS> Total of (" & LyoCnt & ") Layouts created from PDF pages.", True)
        Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Close()
    End Sub

End Class
