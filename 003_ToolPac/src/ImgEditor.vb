Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Shows a picked image to edit: turn left or right, mirror across or up and down, grey scale or negative. Save
''' writes the result to a new time-stamped copy and repoints the definition to it, as the processor does; Cancel
''' leaves the file as it was.
''' </summary>
Public Class ImgEditor
    ''' <summary>
    ''' Stays Null when the pick is cancelled; Load then closes the form.
    ''' </summary>
    Private ImgOid As ObjectId = ObjectId.Null

    Public Sub New()
        InitializeComponent()
        ' One handler serves every toolbar item and tells them apart by the item's Name.
        For Each BarItm As ToolStripItem In EdtBar.Items : AddHandler BarItm.Click, AddressOf EdtBar_Click : Next
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Image to Edit: ")
        EntOpt.SetRejectMessage(vbLf & "DS> Selection Error !")
        EntOpt.AddAllowedClass(GetType(RasterImage), True)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        ImgOid = EntRes.ObjectId
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            ' The bitmap shown comes from the file of the image's definition, not from the entity.
            ImgBox.Image = ExtRasterDef.GetBitmap(ActTra.GetObject(CType(ActTra.GetObject(ImgOid, OpenMode.ForRead), RasterImage).ImageDefId, OpenMode.ForRead))
        End Using
    End Sub

    ''' <summary>
    ''' The constructor prompts before the form shows, so Load can close the form when nothing was
    ''' picked.
    ''' </summary>
    Private Sub ImgEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If ImgOid.IsNull Then Close()
    End Sub

    Private Sub EdtBar_Click(sender As Object, e As EventArgs)
        ' Each button changes the shown bitmap itself, so edits add up. Rotate270 turns a quarter
        ' turn to the left and Rotate90 to the right. An item name not listed changes nothing.
        Dim ImgBmp As Bitmap = ImgBox.Image
        Select Case CType(sender, ToolStripItem).Name
            Case "EdtLft" : ImgBmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
            Case "EdtRgt" : ImgBmp.RotateFlip(RotateFlipType.Rotate90FlipNone)
            Case "EdtHor" : ImgBmp.RotateFlip(RotateFlipType.RotateNoneFlipX)
            Case "EdtVer" : ImgBmp.RotateFlip(RotateFlipType.RotateNoneFlipY)
            Case "EdtGry" : GenImage.GrayScale(ImgBmp)
            Case "EdtNeg" : GenImage.Negative(ImgBmp)
        End Select
        ' Reassigning and invalidating makes the box repaint, which matters after a turn swaps
        ' width and height.
        ImgBox.Image = ImgBmp
        ImgBox.Invalidate()
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            ' The definition is opened for write because it is repointed to the new file.
            Dim ImgDef As RasterImageDef = ActTra.GetObject(CType(ActTra.GetObject(ImgOid, OpenMode.ForRead), RasterImage).ImageDefId, OpenMode.ForWrite)
            Dim NewFil As String = NewImageName(ImgDef.ActiveFileName)
            PostImageUpdate(ImgDef.ObjectId, ImgDef.ActiveFileName)
            PostImageUpdate(ImgDef.ObjectId, NewFil)
            ' The new file is written before SetBitmap, so it exists when the definition is
            ' pointed at it.
            GenImage.SaveByStream(ImgBox.Image, NewFil)
            ExtRasterDef.SetBitmap(ImgDef, NewFil)
            ActTra.Commit()
        End Using
        DialogResult = DialogResult.OK
    End Sub

End Class
