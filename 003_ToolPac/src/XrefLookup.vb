Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>Reverse lookup: lists the drawings of a folder (and its subfolders) that attach the given drawing as a reference.</summary>
Public Class XrefLookup

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' The current drawing is the default target and its folder the default search root.
        DwgNam.Text = SupExtEditor.ActEdt.Document.Name
        FolNam.Text = Path.GetDirectoryName(DwgNam.Text)
    End Sub

    Private Sub Search_Click(sender As Object, e As EventArgs) Handles Search.Click
        ResLst.Items.Clear()
        If Not Directory.Exists(FolNam.Text) Then MsgBox("Folder Not Found!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' Normalised to a full path so it compares with the full paths built by XrefFile.
        Dim TgtFil As String = Path.GetFullPath(DwgNam.Text)
        For Each DwgFil As String In Directory.GetFiles(FolNam.Text, "*.dwg", SearchOption.AllDirectories)
            ' The target itself is skipped so it cannot list itself.
            If String.Equals(DwgFil, TgtFil, StringComparison.OrdinalIgnoreCase) Then Continue For
            Try
                ' Each file is read into its own database, disposed before the next file.
                Using DwgDat As Database = DwgSideDb.ReadDwg(DwgFil), Trn As Transaction = DwgDat.TransactionManager.StartTransaction
                    For Each BlkOid As ObjectId In CType(DwgDat.BlockTableId.GetObject(OpenMode.ForRead), BlockTable)
                        Dim BlkRec As BlockTableRecord = CType(BlkOid.GetObject(OpenMode.ForRead), BlockTableRecord)
                        ' Saved paths are resolved against the scanned drawing's folder, so
                        ' "..\a.dwg" can match; Exit For lists each drawing once however many of
                        ' its references point to the target.
                        If BlkRec.IsFromExternalReference AndAlso String.Equals(XrfCmdUtils.XrefFile(BlkRec.PathName, DwgFil), TgtFil, StringComparison.OrdinalIgnoreCase) Then ResLst.Items.Add(DwgFil) : Exit For
                    Next
                End Using
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' Only AutoCAD runtime errors are caught and reported; other exceptions leave the
                ' loop.
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Skipped, Not Read: " & DwgFil)
            End Try
        Next
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & ResLst.Items.Count & " Drawing(s) Reference " & Path.GetFileName(TgtFil))
    End Sub

End Class
