Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Captures the primary screen (the dialog hidden meanwhile) to a time-stamped PNG beside the drawing (in the temp
''' folder for an unnamed drawing) and attaches it at the insertion point, the given width wide.
''' </summary>
Public Class ImgCaptureIns
    ''' <summary>
    ''' Registry key under "ToolPac" for this dialog's saved width and insertion point.
    ''' </summary>
    Private ObjKey As String = "ImgCapIns"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' The default width is 10 here, unlike the image attach dialog.
        ImgWid.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "ImgWid", "10")
        InsPnt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "InsPnt", "0,0")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ImgWid", ImgWid.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "InsPnt", InsPnt.Text)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim WidVal As Double = Val(ImgWid.Text)
        If WidVal <= 0 Then MsgBox("Image Width Needed!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' Appending ",0" supplies a Y of 0 when only X is typed: "3" becomes "3,0".
        Dim PntVal() As String = (InsPnt.Text & ",0").Split(","c)
        ' An untitled drawing has no folder yet, so the capture goes to the temp folder.
        Dim DwgDir As String = If(SupExtEditor.Titled(SupExtEditor.ActEdt), SupExtEditor.DwgPath(SupExtEditor.ActEdt), Path.GetTempPath)
        Dim CapFil As String = Path.Combine(DwgDir, "Capture " & GenDateTime.DateTimeKey(Nothing) & ".png")
        ' Only the primary screen's bounds are used, so other monitors are not captured.
        Dim ScrRec As Rectangle = Screen.PrimaryScreen.Bounds
        ' Hiding the dialog, letting pending messages run and waiting 250 ms give the windows
        ' behind time to repaint; without this the dialog could appear in the capture.
        Hide()
        GenSystem.DoEvents()
        Threading.Thread.Sleep(250)
        Using CapBmp As New Bitmap(ScrRec.Width, ScrRec.Height), CapGph As Graphics = Graphics.FromImage(CapBmp)
            ' Copies the screen area starting at the screen's own origin into the bitmap at 0,0,
            ' so a primary screen not placed at 0,0 is still captured whole.
            CapGph.CopyFromScreen(ScrRec.Location, Point.Empty, ScrRec.Size)
            ' The PNG is written before attaching, because the image definition is loaded from
            ' that file.
            GenImage.SaveByStream(CapBmp, CapFil)
        End Using
        Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            SupExtBlockRec.AddImage(SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite), SupExtDatabase.ImageLoad(SupExtDatabase.ActDbs(), CapFil, ""), _
                New Point3d(Val(PntVal(0)), Val(PntVal(1)), 0), WidVal)
            ActTra.Commit()
        End Using
        DialogResult = DialogResult.OK
    End Sub

End Class
