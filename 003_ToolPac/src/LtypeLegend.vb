Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Draws a legend of the checked linetypes from a picked point down: a line of the given length in each linetype,
''' its name beside it, rows the spacing apart.
''' </summary>
Public Class LtypeLegend
    ''' <summary>
    ''' The registry subkey under which the spacing, height and length are remembered between runs.
    ''' </summary>
    Private ObjKey As String = "GenLinLeg"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        For Each LtpNam As String In DwgSideDb.TableNames(SupExtDatabase.ActDbs, SupExtDatabase.ActDbs.LinetypeTableId)
            ' ByBlock and ByLayer are skipped in any letter case, and every other linetype starts
            ' checked.
            If Not {"BYBLOCK", "BYLAYER"}.Contains(LtpNam.ToUpper) Then LtpLst.Items.Add(LtpNam, True)
        Next
        ' The defaults 10, 2.5 and 50 are used until values have been saved once.
        RowSpc.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "RowSpc", "10")
        TxtHgt.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "TxtHgt", "2.5")
        LinLen.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "LinLen", "50")
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim SpcVal As Double = GenStrings.ToDouble(RowSpc.Text), HgtVal As Double = GenStrings.ToDouble(TxtHgt.Text), LenVal As Double = GenStrings.ToDouble(LinLen.Text)
        ' At least one linetype must be checked, and all three numbers must be above zero.
        If LtpLst.CheckedItems.Count = 0 OrElse SpcVal <= 0 OrElse HgtVal <= 0 OrElse LenVal <= 0 Then MsgBox("Check Linetypes, Spacing, Height and Length!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' The values are stored only after they pass the check, so rejected input is never
        ' remembered.
        GenRegistry.RegPutValue("ToolPac", ObjKey, "RowSpc", RowSpc.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "TxtHgt", TxtHgt.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "LinLen", LinLen.Text)
        ' The form is made invisible while the point is picked in the drawing, and it is closed
        ' afterwards whether or not the pick succeeds.
        Opacity = 0
        Dim PtrIns As PromptPointResult = SupExtEditor.ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> Legend Insertion Point:"))
        If PtrIns.Status = PromptStatus.OK Then
            Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim CurSpc As BlockTableRecord = SupExtEditor.ActSpc
                Dim RowIdx As Integer = 0
                For Each LtpNam As String In LtpLst.CheckedItems
                    ' Each row steps down by the spacing. With a pick at (100,200) and a spacing
                    ' of 10, the third row lies at y = 180.
                    Dim RowPnt As New Point3d(PtrIns.Value.X, PtrIns.Value.Y - RowIdx * SpcVal, PtrIns.Value.Z)
                    Dim LegLin As New Line(RowPnt, New Point3d(RowPnt.X + LenVal, RowPnt.Y, RowPnt.Z)) With {.Linetype = LtpNam}
                    ' The name starts one text height past the end of the line. With x = 100, a
                    ' length of 50 and a height of 2.5, it starts at x = 152.5.
                    Dim LegTxt As New DBText With {.Position = New Point3d(RowPnt.X + LenVal + HgtVal, RowPnt.Y, RowPnt.Z), .Height = HgtVal, .TextString = LtpNam}
                    For Each LegEnt As Entity In {LegLin, LegTxt}
                        CurSpc.AppendEntity(LegEnt)
                        ' Registering each new entity with the transaction is what lets the commit
                        ' keep it.
                        ThisTrx.AddNewlyCreatedDBObject(LegEnt, True)
                    Next
                    RowIdx += 1
                Next
                ' A cancelled pick skips this block, so nothing is added to the drawing.
                ThisTrx.Commit()
            End Using
        End If
        Close()
    End Sub

End Class
