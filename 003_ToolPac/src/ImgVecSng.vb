Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Traces a picked image into closed polylines: the outline of every area of pixels darker than the threshold
''' (mean of red, green and blue; clear pixels count as light), along the pixel edges, on the layer given (blank keeps
''' the current layer). ImgVecMul does the same for a selection of images.
''' </summary>
Public Class ImgVecSng
    ''' <summary>
    ''' False here gives a single pick; ImgVecMul's constructor sets it to ask for a selection.
    ''' </summary>
    Protected MulSel As Boolean

    Public Sub New()
        InitializeComponent()
        ' Defaults are threshold 128 and a blank layer.
        ThrNum.Value = GenRegistry.RegGetValue("ToolPac", "ImgVector", "ThrNum", 128)
        LayNam.Text = GenRegistry.RegGetValue("ToolPac", "ImgVector", "LayNam", "")
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' The settings are stored before the prompts, so a cancelled pick keeps them.
        GenRegistry.RegPutValue("ToolPac", "ImgVector", "ThrNum", CInt(ThrNum.Value))
        GenRegistry.RegPutValue("ToolPac", "ImgVector", "LayNam", LayNam.Text)
        Dim ImgIds As New List(Of ObjectId)
        If MulSel Then
            SupExtEditor.ActEdt().WriteMessage(vbLf & "DS> Select Images to Trace ...")
            Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "IMAGE")}))
            If SelRes.Status <> PromptStatus.OK Then Exit Sub
            ImgIds.AddRange(SelRes.Value.GetObjectIds)
        Else
            Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Image: ")
            EntOpt.SetRejectMessage(vbLf & "DS> Selection Error !")
            EntOpt.AddAllowedClass(GetType(RasterImage), True)
            Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(EntOpt)
            If EntRes.Status <> PromptStatus.OK Then Exit Sub
            ImgIds.Add(EntRes.ObjectId)
        End If
        Dim PlyCnt As Integer = 0
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
            ' A named layer is added through LayerAdd with colour index 7 before any polyline uses
            ' it.
            If GenStrings.IsValid(LayNam.Text) Then SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs(), LayNam.Text, 7)
            For Each ImgOid As ObjectId In ImgIds
                Dim ImgRef As RasterImage = ActTra.GetObject(ImgOid, OpenMode.ForRead)
                ' Maps the pixel corners that Outlines returns to drawing coordinates, so tracing
                ' follows the image's position, scale and rotation.
                Dim PixMat As Matrix3d = ImgRef.PixelToModelTransform
                Using ImgBmp As Bitmap = ExtRasterDef.GetBitmap(ActTra.GetObject(ImgRef.ImageDefId, OpenMode.ForRead))
                    ' The decimal threshold value is passed as an Integer.
                    For Each PixLop As List(Of Point) In Outlines(ImgBmp, ThrNum.Value)
                        Dim NewPly As New Polyline
                        NewPly.SetDatabaseDefaults()
                        For Each PixPnt As Point In PixLop
                            ' Z is dropped and the width and bulge are 0, so each side is a
                            ' straight segment.
                            Dim DwgPnt As Point3d = New Point3d(PixPnt.X, PixPnt.Y, 0).TransformBy(PixMat)
                            NewPly.AddVertexAt(NewPly.NumberOfVertices, New Point2d(DwgPnt.X, DwgPnt.Y), 0, 0, 0)
                        Next
                        ' Closing joins the last vertex to the first, since Outlines does not
                        ' repeat the start corner.
                        NewPly.Closed = True
                        If GenStrings.IsValid(LayNam.Text) Then NewPly.Layer = LayNam.Text
                        MdlSpc.AppendEntity(NewPly)
                        ActTra.AddNewlyCreatedDBObject(NewPly, True)
                        PlyCnt += 1
                    Next
                End Using
            Next
            ActTra.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Total of (" & PlyCnt & ") outlines traced.", True)
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' The closed outlines, in pixel corner coordinates (column, row from the top), of the dark areas of the bitmap;
    ''' only the corners where the outline turns are kept.
    ''' </summary>
    Private Shared Function Outlines(ByVal WrkBmp As Bitmap, ByVal ThrVal As Integer) As List(Of List(Of Point))
        Outlines = New List(Of List(Of Point))
        ' A point outside the bitmap counts as light, so dark pixels on the border get edges along
        ' it. The sum starts from CInt because adding three Byte values could overflow. For
        ' (100,150,110) the mean is 120, which is dark under 128.
        Dim IsDark = Function(PixX As Integer, PixY As Integer) As Boolean
                         If PixX < 0 OrElse PixY < 0 OrElse PixX >= WrkBmp.Width OrElse PixY >= WrkBmp.Height Then Return False
                         Dim PixClr As Color = WrkBmp.GetPixel(PixX, PixY)
                         Return PixClr.A > 0 AndAlso (CInt(PixClr.R) + PixClr.G + PixClr.B) / 3 < ThrVal
                     End Function
        ' Each edge between a dark and a light pixel, run clockwise round the dark side.
        Dim EdgDic As New Dictionary(Of Point, List(Of Point))
        ' Keys are start corners and values are end corners. A corner can start two edges where
        ' dark pixels meet only at a diagonal.
        Dim AddEdg = Sub(BegX As Integer, BegY As Integer, EndX As Integer, EndY As Integer)
                         Dim BegPnt As New Point(BegX, BegY)
                         If Not EdgDic.ContainsKey(BegPnt) Then EdgDic(BegPnt) = New List(Of Point)
                         EdgDic(BegPnt).Add(New Point(EndX, EndY))
                     End Sub
        For PixY As Integer = 0 To WrkBmp.Height - 1
            For PixX As Integer = 0 To WrkBmp.Width - 1
                If IsDark(PixX, PixY) Then
                    ' The four sides run top left to right, right side down, bottom right to left
                    ' and left side up. This is clockwise with rows going down. A lone dark pixel
                    ' at (2,3) gives (2,3)→(3,3)→(3,4)→(2,4)→(2,3).
                    If Not IsDark(PixX, PixY - 1) Then AddEdg(PixX, PixY, PixX + 1, PixY)
                    If Not IsDark(PixX + 1, PixY) Then AddEdg(PixX + 1, PixY, PixX + 1, PixY + 1)
                    If Not IsDark(PixX, PixY + 1) Then AddEdg(PixX + 1, PixY + 1, PixX, PixY + 1)
                    If Not IsDark(PixX - 1, PixY) Then AddEdg(PixX, PixY + 1, PixX, PixY)
                End If
            Next
        Next
        ' Chain the edges into loops, then drop the corners that lie on a straight run.
        While EdgDic.Count > 0
            ' The walk starts at any remaining corner, always takes the first edge left there and
            ' removes each edge it uses. Every corner is entered as often as it is left, so the
            ' walk comes back to its start. Light holes inside a dark area make loops of their
            ' own.
            Dim BegPnt As Point = EdgDic.Keys.First, CurPnt As Point = BegPnt, PixLop As New List(Of Point)
            Do
                PixLop.Add(CurPnt)
                Dim NexPnt As Point = EdgDic(CurPnt)(0)
                EdgDic(CurPnt).RemoveAt(0)
                If EdgDic(CurPnt).Count = 0 Then EdgDic.Remove(CurPnt)
                CurPnt = NexPnt
            Loop Until CurPnt = BegPnt
            ' A corner is kept only when the step into it and the step out of it differ in sign in
            ' X or Y. On (0,0),(1,0),(2,0),(2,1), the corner (1,0) is dropped and (2,0) is kept.
            ' Adding LopCnt-1 before Mod keeps the previous index from going negative.
            Dim LopCnt As Integer = PixLop.Count
            Outlines.Add(PixLop.Where(Function(PixPnt, PixIdx) _
                Math.Sign(PixPnt.X - PixLop((PixIdx + LopCnt - 1) Mod LopCnt).X) <> Math.Sign(PixLop((PixIdx + 1) Mod LopCnt).X - PixPnt.X) OrElse _
                Math.Sign(PixPnt.Y - PixLop((PixIdx + LopCnt - 1) Mod LopCnt).Y) <> Math.Sign(PixLop((PixIdx + 1) Mod LopCnt).Y - PixPnt.Y)).ToList)
        End While
    End Function

End Class
