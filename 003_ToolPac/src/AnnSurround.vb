Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Surrounds each selected text with a rectangle or a circle about its extents, the offset distance away, drawn in the
''' current space.
''' </summary>
Public Class AnnSurround
    Private ObjKey As String = "AnnSurAdd"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' The shape options are set from the one stored flag, so exactly one is on; rectangle is
        ' the default.
        ShpCir.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "ShpCir", False)
        ShpRec.Checked = Not ShpCir.Checked
        OffDis.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "OffDis", "0.5")
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' IsNumeric guards the conversion. Negative offsets are refused, and zero draws the shape
        ' right on the extents.
        If Not IsNumeric(OffDis.Text) OrElse GenStrings.ToDouble(OffDis.Text) < 0 Then MsgBox("Offset Must Be a Number, Zero or More!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Dim OffVal As Double = GenStrings.ToDouble(OffDis.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ShpCir", ShpCir.Checked)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "OffDis", OffDis.Text)
        Opacity = 0
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "MTEXT,TEXT")}))
        If SelRes.Status = PromptStatus.OK Then
            Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim CurSpc As BlockTableRecord = SupExtEditor.ActSpc
                For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                    ' GeometricExtents is the box along the X and Y axes about the text. Rotated
                    ' text therefore gets a box about its turned outline, not one turned with it.
                    Dim TxtExt As Extents3d = CType(ThisTrx.GetObject(EntOid, OpenMode.ForRead), Entity).GeometricExtents
                    Dim MinPnt As Point3d = TxtExt.MinPoint, MaxPnt As Point3d = TxtExt.MaxPoint
                    Dim NewEnt As Entity
                    If ShpCir.Checked Then
                        ' The centre is the middle of the box and the radius is half its diagonal
                        ' plus the offset, so at offset 0 the box corners lie on the circle. For
                        ' example, a 4 by 3 box has diagonal 5, giving radius 2.5 plus the offset.
                        NewEnt = New Circle(MinPnt + (MaxPnt - MinPnt) / 2, Vector3d.ZAxis, MinPnt.DistanceTo(MaxPnt) / 2 + OffVal)
                    Else
                        Dim NewPly As New Polyline With {.Closed = True}
                        ' Corners go counter-clockwise from lower left, each pushed out by the
                        ' offset. For example, box (0,0) to (10,2) with offset 0.5 gives
                        ' (-0.5,-0.5) to (10.5,2.5).
                        NewPly.AddVertexAt(0, New Point2d(MinPnt.X - OffVal, MinPnt.Y - OffVal), 0, 0, 0)
                        NewPly.AddVertexAt(1, New Point2d(MaxPnt.X + OffVal, MinPnt.Y - OffVal), 0, 0, 0)
                        NewPly.AddVertexAt(2, New Point2d(MaxPnt.X + OffVal, MaxPnt.Y + OffVal), 0, 0, 0)
                        NewPly.AddVertexAt(3, New Point2d(MinPnt.X - OffVal, MaxPnt.Y + OffVal), 0, 0, 0)
                        ' Polyline vertices are 2D, so the elevation carries the lowest Z of the
                        ' text extents.
                        NewPly.Elevation = MinPnt.Z
                        NewEnt = NewPly
                    End If
                    ' The drawing's current defaults, such as layer and color, are applied to the
                    ' new shape.
                    NewEnt.SetDatabaseDefaults(SupExtDatabase.ActDbs)
                    CurSpc.AppendEntity(NewEnt)
                    ThisTrx.AddNewlyCreatedDBObject(NewEnt, True)
                Next
                ThisTrx.Commit()
            End Using
            ' The count is of the whole selection, since each selected text gets exactly one
            ' shape.
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & SelRes.Value.GetObjectIds.Length & " Text(s) Surrounded")
        End If
        Close()
    End Sub

End Class
