Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Palette of the image files the active drawing links to: name, state (Found or Missing) and file of each image
''' definition. Refresh reads the drawing again; Repath points the selected definition at another file and loads it.
''' </summary>
Public Class ImgBrowse

    ''' <summary>
    ''' The list is filled while the palette is built, so it shows the active drawing straight away.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        LnkFill()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the drawing's image dictionary, one row per definition. The row's Tag
    ''' holds the definition's ObjectId, which LnkPth_Click opens for writing.
    ''' </summary>
    Private Sub LnkFill()
        LnkLst.Items.Clear()
        Dim ActDwg As Database = SupExtDatabase.ActDbs()
        Using ActTra As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim DicOid As ObjectId = RasterImageDef.GetImageDictionary(ActDwg)
            ' A drawing with no image dictionary leaves the list empty; leaving here still
            ' disposes the transaction.
            If DicOid.IsNull Then Exit Sub
            For Each DicEnt As DBDictionaryEntry In CType(ActTra.GetObject(DicOid, OpenMode.ForRead), DBDictionary)
                Dim ImgDef As RasterImageDef = ActTra.GetObject(DicEnt.Value, OpenMode.ForRead)
                ' The state is decided by whether ActiveFileName exists on disk at the moment of
                ' filling.
                LnkLst.Items.Add(New ListViewItem({DicEnt.Key, If(File.Exists(ImgDef.ActiveFileName), "Found", "Missing"), ImgDef.ActiveFileName}) With {.Tag = DicEnt.Value})
            Next
        End Using
    End Sub

    Private Sub LnkRef_Click(sender As Object, e As EventArgs) Handles LnkRef.Click
        LnkFill()
    End Sub

    Private Sub LnkPth_Click(sender As Object, e As EventArgs) Handles LnkPth.Click
        ' Only the first selected row is repathed.
        If LnkLst.SelectedItems.Count = 0 Then Exit Sub
        Using FilDia As New OpenFileDialog With {.Filter = GenImage.ImageFilters(), .Title = "Select Image File"}
            If FilDia.ShowDialog() <> DialogResult.OK Then Exit Sub
            ' The document is locked before the definition is opened for writing, because this
            ' palette changes the drawing from outside a command.
            Using DocLck As DocumentLock = Application.DocumentManager.MdiActiveDocument.LockDocument, _
                ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
                Dim ImgDef As RasterImageDef = ActTra.GetObject(LnkLst.SelectedItems(0).Tag, OpenMode.ForWrite)
                ImgDef.SourceFileName = FilDia.FileName
                ' Load reads the newly named file, so the image shows its new source.
                ImgDef.Load()
                ActTra.Commit()
            End Using
        End Using
        ' The list is refilled so that the state and file columns reflect the new path.
        LnkFill()
    End Sub

End Class
