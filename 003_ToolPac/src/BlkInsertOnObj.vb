Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Inserts a block on each selected object: at a point's position, a circle's or arc's center, an insert's base point,
''' else the middle of the object's extents; on the object's layer if asked, the objects erased if asked.
''' </summary>
Public Class BlkInsertOnObj
    ''' <summary>
    ''' The same key names the registry section that keeps this dialog's settings and the help topic
    ''' opened by ShoHlp.
    ''' </summary>
    Private ObjKey As String = "BlkInsObj"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            BlkNam.Items.AddRange(SupExtDatabase.BlockList(SupExtDatabase.ActDbs, False, False).ToArray)
        End Using
        ' The last block name is restored as typed text and may no longer exist in the drawing.
        ' Accept checks it against the list before using it.
        BlkNam.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "BlkNam", "")
        BlkScl.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "BlkScl", "1")
        ObjLay.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "ObjLay", True)
        ObjDel.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "ObjDel", False)
    End Sub

    ''' <summary>The point of an object a block goes on.</summary>
    Private Function ObjPoint(ByVal ObjEnt As Entity) As Point3d
        ' The type tests run in order and the first match decides, so a point, circle, arc or
        ' insert never falls through to the extents.
        If TypeOf ObjEnt Is DBPoint Then Return CType(ObjEnt, DBPoint).Position
        If TypeOf ObjEnt Is Circle Then Return CType(ObjEnt, Circle).Center
        If TypeOf ObjEnt Is Arc Then Return CType(ObjEnt, Arc).Center
        If TypeOf ObjEnt Is BlockReference Then Return CType(ObjEnt, BlockReference).Position
        ' Any other object gets the middle of its extents. For example, min (0,0,0) and max
        ' (10,4,2) give (5,2,1).
        Dim ObjExt As Extents3d = ObjEnt.GeometricExtents
        Return New Point3d((ObjExt.MinPoint.X + ObjExt.MaxPoint.X) / 2, (ObjExt.MinPoint.Y + ObjExt.MaxPoint.Y) / 2, (ObjExt.MinPoint.Z + ObjExt.MaxPoint.Z) / 2)
    End Function

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim SclVal As Double = GenStrings.ToDouble(BlkScl.Text)
        If Not BlkNam.Items.Contains(BlkNam.Text) OrElse SclVal <= 0 Then MsgBox("Check Block and Scale!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "BlkNam", BlkNam.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "BlkScl", BlkScl.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ObjLay", ObjLay.Checked)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ObjDel", ObjDel.Checked)
        ' Opacity 0 hides the form without closing it, so the user can select objects in the
        ' drawing.
        Opacity = 0
        ' No filter is given, so objects of any type can be selected; ObjPoint finds a position
        ' for each.
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection()
        If SelRes.Status = PromptStatus.OK Then
            Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim BlkRec As BlockTableRecord = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlkNam.Text, OpenMode.ForRead)
                For Each ObjOid As ObjectId In SelRes.Value.GetObjectIds
                    ' The object is opened for write because it may be erased below.
                    Dim ObjEnt As Entity = CType(ObjOid.GetObject(OpenMode.ForWrite), Entity)
                    ' Each insert gets rotation 0 and the scale typed, and no attribute values are
                    ' passed.
                    Dim BlkRef As BlockReference = SupExtBlockRec.AddInsert(SupExtEditor.ActSpc, BlkRec, ObjPoint(ObjEnt), SclVal, 0, Nothing)
                    If ObjLay.Checked Then BlkRef.LayerId = ObjEnt.LayerId
                    ' The object is erased only after its point has been taken and the insert
                    ' created, all in the same transaction.
                    If ObjDel.Checked Then ObjEnt.Erase()
                Next
                ThisTrx.Commit()
            End Using
            ' One insert is made per selected object, so the selection count is the number of
            ' blocks inserted.
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & SelRes.Value.GetObjectIds.Length & " Block(s) Inserted")
        End If
        ' The form closes whether the selection succeeded or was cancelled.
        Close()
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        ' The help topic is looked up by the same key as the saved settings.
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

End Class
