''' <summary>
''' Sets the direction of the polylines selected after OK: those that do not already run the chosen way (clockwise
''' or counterclockwise in plan) are reversed. The choice is kept for next time.
''' </summary>
Public Class PolyDirection

    Private ObjKey As String = "PlnSetDir"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        DirCcw.Checked = CBool(GenRegistry.RegGetValue("ToolPac", ObjKey, "DirCcw", False))
        DirClk.Checked = Not DirCcw.Checked
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        GenRegistry.RegPutValue("ToolPac", ObjKey, "DirCcw", DirCcw.Checked)
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim ObjIDs As List(Of Long) = PmtGetSelection("DS> Select Polylines to Set Direction ...", {0S}, {"LWPOLYLINE,POLYLINE"})
        Dim RevCnt As Integer = 0
        For Each PolyID As Long In ObjIDs
            Dim PolyDat As New DsPolylineX()
            ' A polyline already running the chosen way is left as it is.
            If PolyGetX(PolyID, PolyDat) AndAlso ClockwiseX(PolyDat.VtxPts.ToList) <> DirClk.Checked Then
                PolylineReverseX(PolyDat)
                If PolyUpdateX(PolyID, PolyDat) Then RevCnt += 1
            End If
        Next
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & RevCnt & " of " & ObjIDs.Count & " Polylines Reversed.", True)
        Close()
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

End Class
