''' <summary>
''' Changes the elevation of the polylines selected after OK: every vertex is set to the value, or raised by it
''' (lowered when negative). The fields are kept for next time.
''' </summary>
Public Class PolyEditElev

    Private ObjKey As String = "PlnEdtElv"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ElvVal.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "ElvVal", "0")
        ElvAdd.Checked = CBool(GenRegistry.RegGetValue("ToolPac", ObjKey, "ElvAdd", False))
        ElvSet.Checked = Not ElvAdd.Checked
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' The dialog stays open while the field holds no number.
        If Not IsNumeric(ElvVal.Text) Then
            MsgBox("Enter an Elevation!", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If
        Dim ElvNum As Double = GenStrings.ToDouble(ElvVal.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ElvVal", ElvVal.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "ElvAdd", ElvAdd.Checked)
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim ObjIDs As List(Of Long) = PmtGetSelection("DS> Select Polylines to Change Elevation ...", {0S}, {"LWPOLYLINE,POLYLINE"})
        For Each PolyID As Long In ObjIDs
            Dim PolyDat As New DsPolylineX()
            If PolyGetX(PolyID, PolyDat) Then
                For VtxIdx As Integer = 0 To PolyDat.VtxPts.Length - 1
                    PolyDat.VtxPts(VtxIdx).Z = If(ElvAdd.Checked, PolyDat.VtxPts(VtxIdx).Z + ElvNum, ElvNum)
                Next
                PolyUpdateX(PolyID, PolyDat)
            End If
        Next
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & ObjIDs.Count & " Polyline Elevations Changed.", True)
        Close()
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

End Class
