Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Draws a grid of lines over a rectangle: one line at each whole multiple of the spacing between
''' the lower-left and upper-right corners, on the chosen layer. The fields are kept for next time.
''' </summary>
Public Class DrawGridGen

    Private ObjKey As String = "DrwGrdGen"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)

        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            GrdLay.Items.AddRange(SupExtDatabase.LayerList(SupExtDatabase.ActDbs, False).ToArray)
            ThisTrx.Commit()
        End Using
        GrdLay.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "GrdLay", SupExtEditor.ActiveLayer())
        For Each TxtBox As TextBox In {BegHor, BegVer, EndHor, EndVer, SpcHor, SpcVer}
            TxtBox.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, TxtBox.Name, TxtBox.Text)
        Next
    End Sub

    Private Sub PntSel_Click(sender As Object, e As EventArgs) Handles PntSel.Click

        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim PtrBeg As PromptPointResult = SupExtEditor.ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> First Corner:"))
        If PtrBeg.Status = PromptStatus.OK Then
            Dim PtrEnd As PromptPointResult = SupExtEditor.ActEdt.GetCorner(New PromptCornerOptions(vbLf & "DS> Other Corner:", PtrBeg.Value))
            If PtrEnd.Status = PromptStatus.OK Then
                ' The corners may be picked in any order; the fields take the lower-left and upper-right.
                BegHor.Text = Math.Min(PtrBeg.Value.X, PtrEnd.Value.X).ToString
                BegVer.Text = Math.Min(PtrBeg.Value.Y, PtrEnd.Value.Y).ToString
                EndHor.Text = Math.Max(PtrBeg.Value.X, PtrEnd.Value.X).ToString
                EndVer.Text = Math.Max(PtrBeg.Value.Y, PtrEnd.Value.Y).ToString
            End If
        End If
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click

        Dim BegX As Double = GenStrings.ToDouble(BegHor.Text), BegY As Double = GenStrings.ToDouble(BegVer.Text)
        Dim EndX As Double = GenStrings.ToDouble(EndHor.Text), EndY As Double = GenStrings.ToDouble(EndVer.Text)
        Dim StpX As Double = GenStrings.ToDouble(SpcHor.Text), StpY As Double = GenStrings.ToDouble(SpcVer.Text)
        ' The dialog stays open on an empty layer, a zero spacing or corners out of order.
        If GenStrings.IsInvalid(GrdLay.Text) OrElse StpX <= 0 OrElse StpY <= 0 OrElse EndX <= BegX OrElse EndY <= BegY Then
            MsgBox("Check Corners, Spacing and Layer!", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If

        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim LayOid As ObjectId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, GrdLay.Text.Trim, 7)
            Dim AddLin = Sub(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) DirectCast(SupExtBlockRec.AddLine(SupExtEditor.ActSpc, X1, Y1, X2, Y2).GetObject(OpenMode.ForWrite), Entity).LayerId = LayOid
            ' Lines sit on whole multiples of the spacing: corners (5,5) and (35,25) with spacing 10
            ' give verticals at 10, 20 and 30 and horizontals at 10 and 20.
            For CurX As Double = Math.Ceiling(BegX / StpX) * StpX To EndX + StpX * 0.000001 Step StpX
                AddLin(CurX, BegY, CurX, EndY)
            Next
            For CurY As Double = Math.Ceiling(BegY / StpY) * StpY To EndY + StpY * 0.000001 Step StpY
                AddLin(BegX, CurY, EndX, CurY)
            Next
            ThisTrx.Commit()
        End Using

        GenRegistry.RegPutValue("ToolPac", ObjKey, "GrdLay", GrdLay.Text.Trim)
        For Each TxtBox As TextBox In {BegHor, BegVer, EndHor, EndVer, SpcHor, SpcVer}
            GenRegistry.RegPutValue("ToolPac", ObjKey, TxtBox.Name, TxtBox.Text)
        Next
        Close()
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

End Class
