Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Nudges the selected objects: Select picks them in the drawing, each arrow button moves them one step (the distance
''' in the box, kept in the settings) up, down, left or right.
''' </summary>
Public Class ObjNudge

    ''' <summary>
    ''' The array stays empty until Select succeeds; a nudge with nothing selected commits an empty
    ''' transaction.
    ''' </summary>
    Private SelIds As ObjectId() = {}

    Private Sub ObjNudge_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The step distance is restored from the ToolPac ObjNudMov NudDis setting, or 1.0 the
        ' first time.
        NudDis.Text = CDbl(RegGetValue("ToolPac", "ObjNudMov", "NudDis", 1.0)).ToString
    End Sub

    Private Sub NudSel_Click(sender As Object, e As EventArgs) Handles NudSel.Click
        FormHide(ActEdt, Me, False)
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection()
        ' A cancelled selection keeps the previous set, so the count shows what is still selected.
        If SelRes.Status = PromptStatus.OK Then SelIds = SelRes.Value.GetObjectIds
        NudCnt.Text = SelIds.Length & " selected"
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub Nudge_Click(sender As Object, e As EventArgs) Handles NudUpp.Click, NudDwn.Click, NudLft.Click, NudRgt.Click
        Dim StpDis As Double
        ' Text that does not parse stops the nudge before anything is moved or saved.
        If Not Double.TryParse(NudDis.Text, StpDis) Then
            MsgBox("Invalid Step Distance !!!", MsgBoxStyle.Exclamation, Text)
            Exit Sub
        End If
        ' The distance is saved on every nudge, so the next opening shows the last step used.
        RegPutValue("ToolPac", "ObjNudMov", "NudDis", StpDis)
        Dim StpVec As Vector3d
        ' Select Case True takes the first matching button and Right falls to Else; for example, a
        ' step of 2.5 with Left gives the vector (-2.5, 0, 0).
        Select Case True
            Case sender Is NudUpp : StpVec = New Vector3d(0, StpDis, 0)
            Case sender Is NudDwn : StpVec = New Vector3d(0, -StpDis, 0)
            Case sender Is NudLft : StpVec = New Vector3d(-StpDis, 0, 0)
            Case Else : StpVec = New Vector3d(StpDis, 0, 0)
        End Select
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each SelId As ObjectId In SelIds
                ' The shift is along the world X and Y axes whatever the current view.
                CType(Trx.GetObject(SelId, OpenMode.ForWrite), Entity).TransformBy(Matrix3d.Displacement(StpVec))
            Next
            Trx.Commit()
        End Using
        ' The screen is redrawn so the moved objects show while the dialog stays open.
        ActEdt.UpdateScreen()
    End Sub

End Class
