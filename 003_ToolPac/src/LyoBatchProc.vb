Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Batch over the listed drawings: in each one the layout named in Layout is renamed to New Name; a drawing is
''' opened, changed, saved in place and its row reports what was done.
''' </summary>
Public Class LyoBatchProc

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' With an empty grid, or with either name blank, nothing is opened.
        If DwgLst.PrcLst.Rows.Count = 0 Then
            MsgBox("No Files Selected To Process", MsgBoxStyle.Exclamation, Text) : Exit Sub
        End If
        If Not IsValid(OldNam.Text) OrElse Not IsValid(NewNam.Text) Then
            MsgBox("Layout and/or New Name Fields Blank", MsgBoxStyle.Exclamation, Text) : Exit Sub
        End If
        For Each WrkRow As DataGridViewRow In DwgLst.PrcLst.Rows
            Dim DwgFil As String = CStr(WrkRow.Cells(0).Value)
            If Not File.Exists(DwgFil) Then
                ' Column 3 holds the status, and a missing file leaves its size columns as they
                ' were.
                WrkRow.Cells(3).Value = "Skipped, Drawing File Missing!" : Continue For
            End If
            ' Column 1 shows the size in kilobytes before processing. For example, 204800 bytes
            ' become "200KB".
            WrkRow.Cells(1).Value = Format(FileLen(DwgFil) / 1024, "0") & "KB"
            ' This status stays unless a layout with the old name is met.
            Dim MsgTxt As String = "Processed, Layout Not Found!"
            ' The drawing is read into a side database with no document, so it never opens in the
            ' editor.
            Using DwgDat As New Database(False, True)
                DwgDat.ReadDwgFile(DwgFil, FileShare.ReadWrite, False, Nothing)
                Using Trn As Transaction = DwgDat.TransactionManager.StartTransaction
                    For Each BtrId As ObjectId In DirectCast(Trn.GetObject(DwgDat.BlockTableId, OpenMode.ForRead), BlockTable)
                        Dim BtrRec As BlockTableRecord = DirectCast(Trn.GetObject(BtrId, OpenMode.ForRead), BlockTableRecord)
                        If Not BtrRec.IsLayout Then Continue For
                        Dim LyoObj As Layout = DirectCast(Trn.GetObject(BtrRec.LayoutId, OpenMode.ForRead), Layout)
                        ' Layout names are matched without regard to case.
                        If Not String.Equals(LyoObj.LayoutName, OldNam.Text, StringComparison.OrdinalIgnoreCase) Then Continue For
                        Try
                            ' The layout was opened for read, so it must be upgraded before it can
                            ' be renamed. A host error turns into the "Not Renamed" status instead
                            ' of stopping the batch.
                            LyoObj.UpgradeOpen()
                            LyoObj.LayoutName = NewNam.Text
                            MsgTxt = "Processed, Layout Renamed!"
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            MsgTxt = "Processed, Layout Not Renamed!"
                        End Try
                        ' Only the first matching layout is handled.
                        Exit For
                    Next
                    ' The commit also runs when nothing matched, and in that case it leaves the
                    ' file on disk untouched.
                    Trn.Commit()
                End Using
                ' Only a changed drawing is written, to a .tmp beside it that then replaces it.
                If MsgTxt = "Processed, Layout Renamed!" Then
                    ' For example, "C:\Plans\A.dwg" is saved as "C:\Plans\A.tmp", then the
                    ' original is deleted and the .tmp is renamed to "A.dwg".
                    Dim TmpFil As String = Path.ChangeExtension(DwgFil, ".tmp")
                    DwgDat.SaveAs(TmpFil, DwgVersion.Current)
                    File.Delete(DwgFil)
                    File.Move(TmpFil, DwgFil)
                End If
            End Using
            ' Column 2 shows the size after processing, which equals the first size when nothing
            ' was saved.
            WrkRow.Cells(2).Value = Format(FileLen(DwgFil) / 1024, "0") & "KB"
            WrkRow.Cells(3).Value = MsgTxt
        Next
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Close()
    End Sub

End Class
