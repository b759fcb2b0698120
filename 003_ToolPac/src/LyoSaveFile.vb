Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Saves each checked layout to its own drawing in the folder given (Browse picks it): the layout's sheet becomes the
''' model space of "Layout name.dwg".
''' </summary>
Public Class LyoSaveFile

    Private Sub LyoSaveFile_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt()) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' Model is left out, so only paper layouts are offered, and each one starts checked.
        For Each LyoNam As String In LyoCmdUtils.LayoutNames
            LyoLst.Items.Add(LyoNam, True)
        Next
        LyoDir.Text = SupExtEditor.Prefix(SupExtEditor.ActEdt)
    End Sub

    Private Sub DirBrw_Click(sender As Object, e As EventArgs) Handles DirBrw.Click
        Using DirDia As New FolderBrowserDialog With {.SelectedPath = LyoDir.Text}
            If DirDia.ShowDialog(Me) = DialogResult.OK Then LyoDir.Text = DirDia.SelectedPath
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not Directory.Exists(LyoDir.Text) Then
            MsgBox("Folder not found: " & LyoDir.Text, MsgBoxStyle.Exclamation, Text)
            Exit Sub
        End If
        Dim Dbs As Database = SupExtDatabase.ActDbs
        For Each LyoNam As String In LyoLst.CheckedItems
            Dim BtrId As ObjectId
            Using Trn As Transaction = Dbs.TransactionManager.StartTransaction
                ' The transaction is only used to look up the layout's block record id and is
                ' never committed.
                BtrId = CType(CType(Dbs.LayoutDictionaryId.GetObject(OpenMode.ForRead), DBDictionary)(LyoNam).GetObject(OpenMode.ForRead), Layout).BlockTableRecordId
            End Using
            ' Wblock of the layout's block record builds a new database in which that block's
            ' contents become model space.
            Using LyoDbs As Database = Dbs.Wblock(BtrId)
                ' The file name is the layout name plus ".dwg", so the layout "Sheet A" becomes
                ' "Sheet A.dwg" in the chosen folder.
                LyoDbs.SaveAs(Path.Combine(LyoDir.Text, LyoNam & ".dwg"), DwgVersion.Current)
            End Using
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Layout Saved: " & Path.Combine(LyoDir.Text, LyoNam & ".dwg"), True)
        Next
        ' The form closes only after every checked layout has been written.
        Close()
    End Sub

End Class
