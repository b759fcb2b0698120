Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Drawing.Drawing2D

''' <summary>
''' Draws the outlines of a text in a TrueType font as closed polylines at a picked point: one
''' polyline for each outline of each glyph (so "O" gives two). The height is the cap height.
''' </summary>
Public Class DrawTextOutline

    Dim ObjKey As String = "DrwTxtOut"

    Private Sub Accept_Click(sender As System.Object, e As System.EventArgs) Handles Accept.Click

        ' Without text or a height above zero nothing is drawn and the dialog stays open.
        Dim HgtVal As Double = GenStrings.ToDouble(TxtHgt.Text)
        If Not GenStrings.IsValid(TxtStr.Text) OrElse HgtVal <= 0 Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FntNam", FntNam.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "TxtHgt", HgtVal)

        Opacity = 0
        Dim PtrIns As PromptPointResult = SupExtEditor.ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> Insertion Point:"))
        If PtrIns.Status = PromptStatus.OK Then
            Using FntFam As New FontFamily(FntNam.Text), RefPth As New GraphicsPath, TxtPth As New GraphicsPath
                ' The capital H gives the cap height and the baseline, which goes through the point.
                RefPth.AddString("H", FntFam, FontStyle.Regular, 100, PointF.Empty, StringFormat.GenericTypographic)
                Dim RefBox As RectangleF = RefPth.GetBounds
                Dim Scl As Double = HgtVal / RefBox.Height
                TxtPth.AddString(TxtStr.Text, FntFam, FontStyle.Regular, 100, PointF.Empty, StringFormat.GenericTypographic)
                TxtPth.Flatten(Nothing, 0.25)
                Dim PthPts As PointF() = TxtPth.PathPoints, PthTyp As Byte() = TxtPth.PathTypes
                Dim FigPts As New List(Of Point3d)
                Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim CurSpc As BlockTableRecord = SupExtEditor.ActSpc()
                    For PntIdx As Integer = 0 To PthPts.Length - 1
                        ' GDI+ runs Y down, the drawing runs Y up.
                        FigPts.Add(New Point3d(PtrIns.Value.X + PthPts(PntIdx).X * Scl, PtrIns.Value.Y + (RefBox.Bottom - PthPts(PntIdx).Y) * Scl, PtrIns.Value.Z))
                        ' A figure ends at the last point or where the next point starts a new one.
                        If PntIdx < PthPts.Length - 1 AndAlso (PthTyp(PntIdx + 1) And 7) <> 0 Then Continue For
                        If FigPts.Count > 1 AndAlso FigPts.First.Equals(FigPts.Last) Then FigPts.RemoveAt(FigPts.Count - 1)
                        If FigPts.Count > 2 Then
                            Dim NewPly As Curve = DirectCast(SupExtPoint3d.ToPolyline(FigPts), Curve)
                            NewPly.SetDatabaseDefaults()
                            NewPly.Closed = True
                            CurSpc.AppendEntity(NewPly)
                            ThisTrx.AddNewlyCreatedDBObject(NewPly, True)
                        End If
                        FigPts.Clear()
                    Next
                    ThisTrx.Commit()
                End Using
            End Using
        End If

        Close()

    End Sub


    Private Sub MainForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt()) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)

        For Each FntFam As FontFamily In FontFamily.Families
            If Not FntNam.Items.Contains(FntFam.Name) Then FntNam.Items.Add(FntFam.Name)
        Next
        ' The last font and height are offered again; the height starts at TEXTSIZE.
        FntNam.SelectedItem = GenRegistry.RegGetValue("ToolPac", ObjKey, "FntNam", FontFamily.GenericSansSerif.Name)
        If FntNam.SelectedIndex < 0 AndAlso FntNam.Items.Count > 0 Then FntNam.SelectedIndex = 0
        TxtHgt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "TxtHgt", SupExtEditor.TextSize(SupExtEditor.ActEdt())).ToString

    End Sub


    Private Sub ShoHlp_Click(sender As System.Object, e As System.EventArgs) Handles ShoHlp.Click

        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)

    End Sub

End Class
