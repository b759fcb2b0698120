''' <summary>
''' Vertex table of a picked polyline: each row holds a vertex's X, Y, Z and the bulge of the segment that starts
''' there. Rows may be edited, added or deleted; OK writes the table and the Closed box back to the polyline.
''' </summary>
Public Class PolyEditor

    Private ObjKey As String = "PlnEdtDia"
    Private PolyID As Long
    Private PolyDat As DsPolylineX

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' OK stays disabled until a polyline has been picked.
        Accept.Enabled = False
    End Sub

    Private Sub ObjSel_Click(sender As Object, e As EventArgs) Handles ObjSel.Click
        Dim SelPnt As New PointX
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        If PmtGetObject("DS> Select Polyline: ", PolyID, SelPnt, "LWPOLYLINE,POLYLINE", "") AndAlso PolyGetX(PolyID, PolyDat) Then
            VtxGrd.Rows.Clear()
            For VtxIdx As Integer = 0 To PolyDat.VtxPts.Length - 1
                VtxGrd.Rows.Add(PolyDat.VtxPts(VtxIdx).X, PolyDat.VtxPts(VtxIdx).Y, PolyDat.VtxPts(VtxIdx).Z, PolyDat.HorBul(VtxIdx))
            Next
            PlnCls.Checked = PolyDat.Closed
            Accept.Enabled = True
        End If
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim VtxRow As List(Of DataGridViewRow) = VtxGrd.Rows.Cast(Of DataGridViewRow).Where(Function(GrdRow) Not GrdRow.IsNewRow).ToList
        ' The dialog stays open on a cell that holds no number, or with fewer than two vertices.
        If VtxRow.Count < 2 OrElse VtxRow.Any(Function(GrdRow) GrdRow.Cells.Cast(Of DataGridViewCell).Any(Function(GrdCel) Not IsNumeric(GrdCel.Value))) Then
            MsgBox("Enter a Number in Every Cell, Two Vertices at Least!", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If
        PolylineResizeX(PolyDat, VtxRow.Count, True)
        For VtxIdx As Integer = 0 To VtxRow.Count - 1
            Dim CelVal As Func(Of Integer, Double) = Function(ColIdx) CDbl(VtxRow(VtxIdx).Cells(ColIdx).Value)
            PolyDat.VtxPts(VtxIdx) = New PointX(CelVal(0), CelVal(1), CelVal(2))
            PolyDat.HorBul(VtxIdx) = CelVal(3)
        Next
        PolyDat.Closed = PlnCls.Checked
        If Not PolyUpdateX(PolyID, PolyDat) Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Error Modifying Polyline!", True)
        Close()
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

End Class
