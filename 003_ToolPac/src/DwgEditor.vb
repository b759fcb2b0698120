Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Edits the model space objects of the listed drawings: the objects whose layer and type names match the filters
''' (with wildcards) go to the new layer, made when missing, and take the new color; each drawing changed is saved.
''' </summary>
Public Class DwgEditor
    ''' <summary>
    ''' Settings section under "ToolPac" for the two filters, the new layer and the new color.
    ''' </summary>
    Private ObjKey As String = "DwgEdtMul"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' Both filters default to "*", which Like matches against any layer or type name.
        FltLay.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "FltLay", "*")
        FltTyp.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "FltTyp", "*")
        NewLay.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "NewLay", "")
        NewCol.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "NewCol", "")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FltLay", FltLay.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FltTyp", FltTyp.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "NewLay", NewLay.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "NewCol", NewCol.Text)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If DwgLst.PrcLst.Rows.Count = 0 Then MsgBox("Nothing to Do!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' A color is an index from 0 (ByBlock) to 256 (ByLayer); a blank box keeps what the objects have.
        Dim ColIdx As Integer = -1
        ' Text that is not a number, or a number outside 0 to 256 such as "300", stops the run
        ' before any drawing is opened.
        If GenStrings.IsValid(NewCol.Text) AndAlso (Not Integer.TryParse(NewCol.Text, ColIdx) OrElse ColIdx < 0 OrElse ColIdx > 256) Then
            MsgBox("Invalid Color Index!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        End If
        ' At least one of a layer or a color must be given, otherwise there is nothing to apply.
        If ColIdx < 0 AndAlso Not GenStrings.IsValid(NewLay.Text) Then MsgBox("No Change Specified!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' The layer name is checked once, before the loop, so a bad name stops the whole run
        ' rather than failing drawing by drawing.
        If GenStrings.IsValid(NewLay.Text) AndAlso Not SupExtEditor.ValidName(SupExtEditor.ActEdt, NewLay.Text) Then MsgBox("Invalid Layer Name!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        For Each WrkRow As DataGridViewRow In DwgLst.PrcLst.Rows
            Dim DwgFil As String = CStr(WrkRow.Cells(0).Value)
            ' A non-empty message from DwgSkip becomes the row's status, and that drawing is not
            ' opened.
            Dim MsgTxt As String = DwgSideDb.DwgSkip(DwgFil, True)
            If MsgTxt = "" Then
                Using DwgDat As Database = DwgSideDb.ReadDwg(DwgFil)
                    ' Names are matched in capitals, so "wall*" finds the layer "Wall-1" and "dbtext" the type DBText.
                    Dim EntIds As ObjectIdCollection = DwgSideDb.ModelIds(DwgDat, Function(WrkEnt) WrkEnt.Layer.ToUpper Like FltLay.Text.ToUpper AndAlso WrkEnt.GetType.Name.ToUpper Like FltTyp.Text.ToUpper)
                    ' When nothing matches, no transaction is started and no save is made, so the
                    ' file on disk stays untouched.
                    If EntIds.Count > 0 Then
                        Using Trn As Transaction = DwgDat.TransactionManager.StartTransaction
                            ' The table is opened for write because the new layer may have to be
                            ' added to it.
                            Dim LayTbl As LayerTable = CType(Trn.GetObject(DwgDat.LayerTableId, OpenMode.ForWrite), LayerTable)
                            ' The layer is created before any entity is moved onto it, because an
                            ' entity's Layer must name a layer that exists.
                            If GenStrings.IsValid(NewLay.Text) AndAlso Not LayTbl.Has(NewLay.Text) Then
                                Dim LayRec As New LayerTableRecord With {.Name = NewLay.Text}
                                LayTbl.Add(LayRec)
                                ' Registering the new record with the transaction makes the commit
                                ' keep it.
                                Trn.AddNewlyCreatedDBObject(LayRec, True)
                            End If
                            For Each EntOid As ObjectId In EntIds
                                Dim WrkEnt As Entity = CType(Trn.GetObject(EntOid, OpenMode.ForWrite), Entity)
                                If GenStrings.IsValid(NewLay.Text) Then WrkEnt.Layer = NewLay.Text
                                ' Index 256 gives ByLayer and 0 gives ByBlock; every other value
                                ' from 1 to 255 sets a fixed color.
                                If ColIdx >= 0 Then WrkEnt.ColorIndex = ColIdx
                            Next
                            ' The commit comes before SaveAs so that the saved file holds the
                            ' edits.
                            Trn.Commit()
                        End Using
                        ' The drawing is written back over its own path, in the current format.
                        DwgDat.SaveAs(DwgFil, DwgVersion.Current)
                    End If
                    MsgTxt = If(EntIds.Count = 0, "Processed, No Objects Matched", "Processed, " & EntIds.Count & " Object(s) Edited")
                End Using
            End If
            WrkRow.Cells(3).Value = MsgTxt
        Next
    End Sub

End Class
