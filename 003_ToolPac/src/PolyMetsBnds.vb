''' <summary>
''' Metes and bounds of a picked polyline: the point of beginning, then one course per segment with its bearing and
''' distance (an arc course gives its chord, radius and arc length), and the area when the polyline is closed.
''' </summary>
Public Class PolyMetsBnds

    Private ObjKey As String = "PlnMetBnd"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub ObjSel_Click(sender As Object, e As EventArgs) Handles ObjSel.Click
        Dim PolyID As Long, SelPnt As New PointX, PolyDat As New DsPolylineX()
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        If PmtGetObject("DS> Select Polyline: ", PolyID, SelPnt, "LWPOLYLINE,POLYLINE", "") AndAlso PolyGetX(PolyID, PolyDat) Then
            Dim VtxCnt As Integer = PolyDat.VtxPts.Length, TotLen As Double = 0
            Dim DesLst As New List(Of String) From {"Point of Beginning: N " & PolyDat.VtxPts(0).Y.ToString("0.000") & " E " & PolyDat.VtxPts(0).X.ToString("0.000")}
            ' A closed polyline also gets its closing course, back to the point of beginning.
            For SegIdx As Integer = 0 To If(PolyDat.Closed, VtxCnt - 1, VtxCnt - 2)
                Dim BegPnt As PointX = PolyDat.VtxPts(SegIdx), EndPnt As PointX = PolyDat.VtxPts((SegIdx + 1) Mod VtxCnt)
                Dim ChdLen As Double = DistanceX(BegPnt, EndPnt, False), BulAng As Double = 4 * Math.Atan(Math.Abs(PolyDat.HorBul(SegIdx)))
                Dim CrsStr As String = "Course " & (SegIdx + 1) & ": " & FmtBearing(AzimuthX(BegPnt, EndPnt), 0, 1) & "  " & ChdLen.ToString("0.000")
                If BulAng > 0 AndAlso ChdLen > 0 Then
                    Dim RadVal As Double = ChdLen / (2 * Math.Sin(BulAng / 2))
                    CrsStr &= " (Chord)  Arc R=" & RadVal.ToString("0.000") & " L=" & (RadVal * BulAng).ToString("0.000")
                    TotLen += RadVal * BulAng
                Else
                    TotLen += ChdLen
                End If
                DesLst.Add(CrsStr)
            Next
            DesLst.Add("Total Length: " & TotLen.ToString("0.000"))
            If PolyDat.Closed Then DesLst.Add("Area: " & PolylineAreaX(PolyDat).ToString("0.000"))
            DesTxt.Lines = DesLst.ToArray
        End If
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

End Class
