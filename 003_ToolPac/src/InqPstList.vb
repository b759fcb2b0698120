Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>The section properties of the selected closed polylines, one row each; open ones are left out and counted.</summary>
Public Class InqPstList

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        PstGrd.Columns.Add("PstHnd", "Handle")
    End Sub

    Private Sub ObjSel_Click(sender As Object, e As EventArgs) Handles ObjSel.Click
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        ' The filter (DXF group 0 = "LWPOLYLINE") lets only lightweight polylines into the
        ' selection.
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New PromptSelectionOptions With {.MessageForAdding = vbLf & "DS> Select Closed Polyline Profiles: "},
                                                                               New SelectionFilter({New TypedValue(0, "LWPOLYLINE")}))
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        PstGrd.Rows.Clear()
        ' Counts the polylines ProfileData rejects; they get no row.
        Dim SkpCnt As Integer
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each PolId As ObjectId In SelRes.Value.GetObjectIds
                Dim PrpLst As Dictionary(Of String, Double) = InqCmdUtils.ProfileData(CType(ThisTrx.GetObject(PolId, OpenMode.ForRead), Polyline))
                If PrpLst Is Nothing Then SkpCnt += 1 : Continue For
                ' Only the Handle column exists until the first accepted profile, whose property
                ' names become the columns. Columns are never removed, so later rows and later
                ' selections rely on every profile giving the same keys in the same order.
                If PstGrd.Columns.Count = 1 Then
                    For Each PrpNam As String In PrpLst.Keys
                        PstGrd.Columns.Add("Pst" & PrpNam, PrpNam)
                    Next
                End If
                ' Each row is the handle followed by every property value, formatted with the
                ' drawing's decimal places.
                PstGrd.Rows.Add({PolId.Handle.ToString}.Concat(PrpLst.Values.Select(Function(PrpVal) InqCmdUtils.Fmt(PrpVal))).ToArray)
            Next
            ThisTrx.Commit()
        End Using
        ' Reported only when at least one polyline was rejected.
        If SkpCnt > 0 Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & SkpCnt & " Open Polylines Skipped")
    End Sub

End Class
