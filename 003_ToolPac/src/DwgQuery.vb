Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Queries the listed drawings by location: the model space objects that lie inside the window (or, with Crossing,
''' touch it) are imported into the current drawing.
''' </summary>
Public Class DwgQuery
    ''' <summary>
    ''' Registry key under "ToolPac" for the four corner boxes and the Crossing choice.
    ''' </summary>
    Private ObjKey As String = "DwgQueImp"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' Each box's control name serves as its registry value name, so each corner keeps its own
        ' value, with "0" the first time.
        For Each QryBox As TextBox In {QryX1, QryY1, QryX2, QryY2}
            QryBox.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, QryBox.Name, "0")
        Next
        QryCrs.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "QryCrs", False)
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        For Each QryBox As TextBox In {QryX1, QryY1, QryX2, QryY2}
            GenRegistry.RegPutValue("ToolPac", ObjKey, QryBox.Name, QryBox.Text)
        Next
        GenRegistry.RegPutValue("ToolPac", ObjKey, "QryCrs", QryCrs.Checked)
    End Sub

    Private Sub QryPik_Click(sender As Object, e As EventArgs) Handles QryPik.Click
        ' The boxes are filled only after both points are picked. Cancelling either prompt leaves
        ' them as they were.
        Dim PntRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> First Corner: "))
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim CrnRes As PromptPointResult = SupExtEditor.ActEdt.GetCorner(New PromptCornerOptions(vbLf & "DS> Other Corner: ", PntRes.Value))
        If CrnRes.Status <> PromptStatus.OK Then Exit Sub
        QryX1.Text = PntRes.Value.X.ToString : QryY1.Text = PntRes.Value.Y.ToString
        QryX2.Text = CrnRes.Value.X.ToString : QryY2.Text = CrnRes.Value.Y.ToString
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If DwgLst.PrcLst.Rows.Count = 0 Then MsgBox("Nothing to Do!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Dim QryVal(3) As Double, QryBox As TextBox() = {QryX1, QryY1, QryX2, QryY2}
        For BoxIdx As Integer = 0 To 3
            If Not Double.TryParse(QryBox(BoxIdx).Text, QryVal(BoxIdx)) Then MsgBox("Invalid Number: " & QryBox(BoxIdx).Text, MsgBoxStyle.Exclamation, Text) : Exit Sub
        Next
        ' The corners may be given in any order.
        Dim MinPnt As New Point2d(Math.Min(QryVal(0), QryVal(2)), Math.Min(QryVal(1), QryVal(3)))
        ' With corners (10, 0) and (2, 8), the window runs from (2, 0) to (10, 8).
        Dim MaxPnt As New Point2d(Math.Max(QryVal(0), QryVal(2)), Math.Max(QryVal(1), QryVal(3)))
        ' An entity whose GeometricExtents throws has no extents to test, so it is never taken.
        Dim InWin = Function(WrkEnt As Entity) As Boolean
                        Dim EntExt As Extents3d
                        Try
                            EntExt = WrkEnt.GeometricExtents
                        Catch ex As Exception
                            Return False
                        End Try
                        If QryCrs.Checked Then
                            ' Crossing takes any overlap. With a window from X 0 to 10, an object
                            ' spanning X 8 to 15 is taken. Edges count as touching.
                            Return EntExt.MinPoint.X <= MaxPnt.X AndAlso EntExt.MaxPoint.X >= MinPnt.X AndAlso EntExt.MinPoint.Y <= MaxPnt.Y AndAlso EntExt.MaxPoint.Y >= MinPnt.Y
                        End If
                        ' A window needs the whole extents inside, edges included. The object
                        ' spanning X 8 to 15 is left out here.
                        Return EntExt.MinPoint.X >= MinPnt.X AndAlso EntExt.MaxPoint.X <= MaxPnt.X AndAlso EntExt.MinPoint.Y >= MinPnt.Y AndAlso EntExt.MaxPoint.Y <= MaxPnt.Y
                    End Function
        For Each WrkRow As DataGridViewRow In DwgLst.PrcLst.Rows
            Dim DwgFil As String = CStr(WrkRow.Cells(0).Value)
            Dim MsgTxt As String = DwgSideDb.DwgSkip(DwgFil, False)
            If MsgTxt = "" Then
                Using DwgDat As Database = DwgSideDb.ReadDwg(DwgFil)
                    ' The model space objects that pass InWin are copied into the current drawing,
                    ' and the row reports how many.
                    MsgTxt = "Processed, " & DwgSideDb.CopyEnts(DwgSideDb.ModelIds(DwgDat, InWin), SupExtDatabase.ActDbs) & " Object(s) Imported"
                End Using
            End If
            WrkRow.Cells(3).Value = MsgTxt
        Next
    End Sub

End Class
