Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Writes each checked block to a drawing file of its name in the chosen folder (its base point at the origin);
''' a file already there is kept unless Overwrite is checked.
''' </summary>
Public Class BlkMultiWrite
    ''' <summary>
    ''' The key names the registry section holding the folder and the Overwrite choice.
    ''' </summary>
    Private ObjKey As String = "BlkMulWrt"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            BlkLst.Items.AddRange(SupExtDatabase.BlockList(SupExtDatabase.ActDbs, False, False).ToArray)
        End Using
        ' The folder defaults to the value DwgPath returns for the active drawing until one has
        ' been saved.
        FolNam.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "FolNam", SupExtEditor.DwgPath(SupExtEditor.ActEdt))
        OvrWrt.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "OvrWrt", False)
    End Sub

    Private Sub FolSel_Click(sender As Object, e As EventArgs) Handles FolSel.Click
        ' The browser opens at the folder currently typed, and the text changes only when OK is
        ' pressed.
        Using FolDlg As New FolderBrowserDialog With {.SelectedPath = FolNam.Text}
            If FolDlg.ShowDialog = DialogResult.OK Then FolNam.Text = FolDlg.SelectedPath
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' The folder is tested before the checked items, so a missing folder is reported even when
        ' nothing is checked.
        If Not Directory.Exists(FolNam.Text) Then MsgBox("Folder Not Found!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        If BlkLst.CheckedItems.Count = 0 Then MsgBox("Nothing Checked!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FolNam", FolNam.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "OvrWrt", OvrWrt.Checked)
        Dim WrtCnt As Integer = 0
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each BlkStr As String In BlkLst.CheckedItems
                ' The file takes the block's name. For example, block "Door" in folder C:\Out
                ' becomes C:\Out\Door.dwg.
                Dim DwgFil As String = Path.Combine(FolNam.Text, BlkStr & ".dwg")
                ' An existing file is kept and reported unless Overwrite is checked; it does not
                ' count toward the total.
                If File.Exists(DwgFil) AndAlso Not OvrWrt.Checked Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Skipped, File Exists: " & DwgFil)
                    Continue For
                End If
                ' Wblock copies the definition into a new database, and the Using block disposes
                ' that database once it has been saved.
                Using BlkDbs As Database = SupExtDatabase.ActDbs.Wblock(SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlkStr, OpenMode.ForRead).ObjectId)
                    BlkDbs.SaveAs(DwgFil, DwgVersion.Current)
                End Using
                ' Only files actually saved are counted, so skipped blocks do not appear in the
                ' closing total.
                WrtCnt += 1
            Next
            ThisTrx.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & WrtCnt & " Block(s) Written")
        Close()
    End Sub

End Class
