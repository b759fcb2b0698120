Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Sets the layout and the view in one go: OK makes the chosen layout (or Model) current and, when a named view is
''' chosen too, shows that view in it.
''' </summary>
Public Class DisVueSetLayout

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Dim Dbs As Database = SupExtDatabase.ActDbs
        Using Trn As Transaction = Dbs.TransactionManager.StartTransaction
            ' Layouts come from the layout dictionary, so Model is listed with the paper layouts;
            ' each entry's value is opened to read its layout name.
            For Each LyoEnt As DBDictionaryEntry In CType(Trn.GetObject(Dbs.LayoutDictionaryId, OpenMode.ForRead), DBDictionary)
                LyoLst.Items.Add(CType(Trn.GetObject(LyoEnt.Value, OpenMode.ForRead), Layout).LayoutName)
            Next
            ' Iterating the view table gives record ids, and each record is opened for its name,
            ' so only named views are offered.
            For Each VueOid As ObjectId In CType(Trn.GetObject(Dbs.ViewTableId, OpenMode.ForRead), ViewTable)
                VueLst.Items.Add(CType(Trn.GetObject(VueOid, OpenMode.ForRead), ViewTableRecord).Name)
            Next
            Trn.Commit()
        End Using
        ' CTAB holds the current layout's name, so the list starts on the layout already in use.
        LyoLst.SelectedItem = Application.GetSystemVariable("CTAB")
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If LyoLst.SelectedItem Is Nothing Then MsgBox("Choose a layout!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' The layout is switched first, so a chosen view is set in the layout just made current.
        Application.SetSystemVariable("CTAB", LyoLst.SelectedItem)
        ' With no view chosen only the layout changes.
        If VueLst.SelectedItem IsNot Nothing Then
            Dim Edt As Autodesk.AutoCAD.EditorInput.Editor = SupExtEditor.ActEdt
            Using Trn As Transaction = Edt.Document.TransactionManager.StartTransaction
                ' The chosen name indexes the view table to get the record's id; that record is
                ' opened and passed to SetCurrentView.
                Edt.SetCurrentView(Trn.GetObject(CType(Trn.GetObject(Edt.Document.Database.ViewTableId, OpenMode.ForRead), ViewTable)(VueLst.SelectedItem), OpenMode.ForRead))
                Trn.Commit()
            End Using
        End If
        DialogResult = DialogResult.OK
    End Sub

End Class
