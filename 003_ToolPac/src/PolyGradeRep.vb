''' <summary>
''' Grade report of a picked polyline: one row per segment with its station, plan length, end elevations and grade
''' in percent (rise over plan length), then a total row from the first vertex to the last.
''' </summary>
Public Class PolyGradeRep

    Private ObjKey As String = "PlnGrdRep"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub ObjSel_Click(sender As Object, e As EventArgs) Handles ObjSel.Click
        Dim PolyID As Long, SelPnt As New PointX, PolyDat As New DsPolylineX()
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        If PmtGetObject("DS> Select Polyline: ", PolyID, SelPnt, "LWPOLYLINE,POLYLINE", "") AndAlso PolyGetX(PolyID, PolyDat) Then
            GrdLst.Items.Clear()
            Dim VtxCnt As Integer = PolyDat.VtxPts.Length, StaVal As Double = 0
            ' A closed polyline also reports its closing segment, back to vertex 0.
            For SegIdx As Integer = 0 To If(PolyDat.Closed, VtxCnt - 1, VtxCnt - 2)
                Dim BegPnt As PointX = PolyDat.VtxPts(SegIdx), EndPnt As PointX = PolyDat.VtxPts((SegIdx + 1) Mod VtxCnt)
                Dim SegLen As Double = DistanceX(BegPnt, EndPnt, False), BulAng As Double = 4 * Math.Atan(Math.Abs(PolyDat.HorBul(SegIdx)))
                ' An arc segment runs its arc length: chord times angle over 2 sin(angle / 2).
                If BulAng > 0 AndAlso SegLen > 0 Then SegLen = SegLen * BulAng / (2 * Math.Sin(BulAng / 2))
                GrdRow((SegIdx + 1).ToString, StaVal, SegLen, BegPnt.Z, EndPnt.Z)
                StaVal += SegLen
            Next
            GrdRow("Total", 0, StaVal, PolyDat.VtxPts(0).Z, PolyDat.VtxPts(If(PolyDat.Closed, 0, VtxCnt - 1)).Z)
        End If
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
    End Sub

    ' One row; a segment with no plan length has no grade.
    Private Sub GrdRow(ByVal RowNam As String, ByVal StaVal As Double, ByVal SegLen As Double, ByVal BegElv As Double, ByVal EndElv As Double)
        GrdLst.Items.Add(New ListViewItem({RowNam, StaVal.ToString("0.000"), SegLen.ToString("0.000"), BegElv.ToString("0.000"), EndElv.ToString("0.000"),
                                           If(SegLen > 0, ((EndElv - BegElv) / SegLen * 100).ToString("0.00"), "-")}))
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

End Class
