Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Lays the image files of a folder out in model space as a catalog: by name, in rows of the given number of columns
''' from (0,0) to the right and down, each image a cell wide with its file name under it.
''' </summary>
Public Class ImgCatalog
    ''' <summary>
    ''' Registry key under "ToolPac" that holds this form's folder, column and width entries between
    ''' sessions.
    ''' </summary>
    Private ObjKey As String = "ImgCatGen"

    ''' <summary>
    ''' The fields are filled from the registry, with an empty folder, 4 columns and width 1 as
    ''' defaults. FormClosing writes back whatever text the fields hold, even text that Accept would
    ''' reject.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        SrcDir.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "SrcDir", "")
        ColNum.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "ColNum", "4")
        CelWid.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "CelWid", "1")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "SrcDir", SrcDir.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ColNum", ColNum.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "CelWid", CelWid.Text)
    End Sub

    Private Sub SrcBrw_Click(sender As Object, e As EventArgs) Handles SrcBrw.Click
        Using DirDlg As New FolderBrowserDialog With {.SelectedPath = SrcDir.Text}
            If DirDlg.ShowDialog = DialogResult.OK Then SrcDir.Text = DirDlg.SelectedPath
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Val reads only the leading number and gives 0 for text that is not a number, so such
        ' entries fail the check below. CInt rounds a fractional column count, so "2.6" becomes 3.
        Dim ColCnt As Integer = CInt(Val(ColNum.Text)), WidVal As Double = Val(CelWid.Text)
        If Not Directory.Exists(SrcDir.Text) OrElse ColCnt < 1 OrElse WidVal <= 0 Then MsgBox("Folder, Columns and Width Needed!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' Extensions are compared upper-cased and without the dot against
        ' GenImage.ImageExtensions. Only the folder itself is listed, not its subfolders. The
        ' order is by full path, ignoring case, so within one folder it follows the file names.
        Dim ImgFil As List(Of String) = Directory.GetFiles(SrcDir.Text).Where(Function(FilNam) GenImage.ImageExtensions.Contains(Path.GetExtension(FilNam).TrimStart("."c).ToUpper)).OrderBy(Function(FilNam) FilNam, StringComparer.OrdinalIgnoreCase).ToList
        ' Cells are placed 1.25 widths apart, which leaves a quarter width for the label and the
        ' gap. With width 1 and 4 columns, file index 5 falls in column 1 and row 1, at (1.25,
        ' -1.25).
        Dim CelStp As Double = WidVal * 1.25
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            Dim BlkTblRcd As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite)
            For FilIdx As Integer = 0 To ImgFil.Count - 1
                ' The row term is negated, so each new row goes down from the first.
                Dim CelPnt As New Point3d((FilIdx Mod ColCnt) * CelStp, -(FilIdx \ ColCnt) * CelStp, 0)
                SupExtBlockRec.AddImage(BlkTblRcd, SupExtDatabase.ImageLoad(SupExtDatabase.ActDbs(), ImgFil(FilIdx), ""), CelPnt, WidVal)
                ' The label sits an eighth of the width below the cell point and is a tenth of the
                ' width high. With width 1 it lies at y -0.125 with height 0.1.
                Dim FilTxt As New DBText With {.Position = CelPnt.Add(New Vector3d(0, -WidVal / 8, 0)), .Height = WidVal / 10, .TextString = Path.GetFileName(ImgFil(FilIdx))}
                BlkTblRcd.AppendEntity(FilTxt)
                ActTra.AddNewlyCreatedDBObject(FilTxt, True)
            Next
            ' Every image and label goes into one transaction. If a step throws, the transaction
            ' is disposed without a commit and nothing is added.
            ActTra.Commit()
        End Using
        ' The count is of every matched file, because each one is placed.
        ResMsg.Text = ImgFil.Count & " Image(s) Catalogued"
    End Sub

End Class
