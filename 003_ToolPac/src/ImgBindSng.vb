Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Binds one image file into a block definition of coloured pixel squares (one drawing unit a pixel, rows going down
''' from the base point); OK hands the block name back, and Insert Block asks the caller to insert it.
''' </summary>
Public Class ImgBindSng
    Private ObjKey As String = "ImgBndBlk"
    Public BlkNam As String
    Public InsBlk As Boolean

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        InsChk.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "InsBlk", True)
    End Sub

    Private Sub SrcBrw_Click(sender As Object, e As EventArgs) Handles SrcBrw.Click
        Using FilDlg As New OpenFileDialog With {.Filter = GenImage.ImageFilters, .Title = "Select Image"}
            If FilDlg.ShowDialog = DialogResult.OK Then SrcFil.Text = FilDlg.FileName
        End Using
    End Sub

    Private Sub SrcFil_TextChanged(sender As Object, e As EventArgs) Handles SrcFil.TextChanged
        BlkTxt.Text = Path.GetFileNameWithoutExtension(SrcFil.Text)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not File.Exists(SrcFil.Text) Then MsgBox("Image File Missing!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        If Not MakeBlock(SrcFil.Text, BlkTxt.Text) Then MsgBox("Block Name Invalid or Already Defined!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        BlkNam = BlkTxt.Text
        InsBlk = InsChk.Checked
        GenRegistry.RegPutValue("ToolPac", ObjKey, "InsBlk", InsBlk)
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Defines block BlkNam from the image file: each run of equal pixels along a row is one insert of the shared
    ''' "ImageBind Pixel" unit square, scaled to the run and coloured as the pixels; near-white and transparent pixels
    ''' give nothing. False when the name is empty or taken.
    ''' </summary>
    Friend Shared Function MakeBlock(ByVal FilNam As String, ByVal BlkNam As String) As Boolean
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            Dim BlkTbl As BlockTable = SupExtDatabase.ActDbs().BlockTableId.GetObject(OpenMode.ForWrite)
            If BlkNam.Trim = "" OrElse BlkTbl.Has(BlkNam) Then Return False
            Dim PixOid As ObjectId = ObjectId.Null
            For Each BlkOid As ObjectId In BlkTbl
                Dim BlkRcd As BlockTableRecord = BlkOid.GetObject(OpenMode.ForRead)
                If BlkRcd.IsAnonymous AndAlso BlkRcd.Comments = "ImageBind Pixel" Then PixOid = BlkOid : Exit For
            Next
            If PixOid.IsNull Then
                Dim PixRcd As New BlockTableRecord With {.Name = "*U", .Comments = "ImageBind Pixel"}
                PixOid = BlkTbl.Add(PixRcd)
                ActTra.AddNewlyCreatedDBObject(PixRcd, True)
                Dim SldPix As New Solid(New Point3d(0, 0, 0), New Point3d(1, 0, 0), New Point3d(0, -1, 0), New Point3d(1, -1, 0)) With {.ColorIndex = 0}
                PixRcd.AppendEntity(SldPix)
                ActTra.AddNewlyCreatedDBObject(SldPix, True)
            End If
            Dim NewRcd As New BlockTableRecord With {.Name = BlkNam}
            BlkTbl.Add(NewRcd)
            ActTra.AddNewlyCreatedDBObject(NewRcd, True)
            Using RasBmp As Bitmap = GenImage.LoadByStream(FilNam)
                For RowCnt As Integer = 0 To RasBmp.Height - 1
                    Dim ColCnt As Integer = 0
                    Do While ColCnt < RasBmp.Width
                        Dim PixClr As Color = RasBmp.GetPixel(ColCnt, RowCnt), RunCnt As Integer = 1
                        Do While ColCnt + RunCnt < RasBmp.Width AndAlso RasBmp.GetPixel(ColCnt + RunCnt, RowCnt).ToArgb = PixClr.ToArgb
                            RunCnt += 1
                        Loop
                        If PixClr.A > 0 AndAlso Not GenColor.IsSimilar(PixClr, Color.White, 20) Then
                            Dim BlkRef As New BlockReference(New Point3d(ColCnt, -RowCnt, 0), PixOid) With {.ScaleFactors = New Scale3d(RunCnt, 1, 1)}
                            BlkRef.Color = SupExtColor.System2Color(PixClr)
                            NewRcd.AppendEntity(BlkRef)
                            ActTra.AddNewlyCreatedDBObject(BlkRef, True)
                        End If
                        ColCnt += RunCnt
                    Loop
                Next
            End Using
            ActTra.Commit()
        End Using
        Return True
    End Function

End Class
