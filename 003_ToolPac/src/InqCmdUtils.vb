Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' Inquiry commands that measure with picked points: areas, distances, coordinates and alternate units,
''' written to the command line in decimal units (the "precision" ones with 8 places).
''' </summary>
Partial Public Module InqCmdUtils

    ' A distance in decimal units with the drawing's places (LUPREC) or the given ones.
    Friend Function Fmt(ByVal Dbl As Double, Optional ByVal DecPla As Integer = -1) As String
        Return Converter.DistanceToString(Dbl, DistanceUnitFormat.Decimal, If(DecPla < 0, SupExtEditor.Decimals(ActEdt), DecPla))
    End Function

    Friend Function FmtPnt(ByVal Pnt As Point3d, Optional ByVal DecPla As Integer = -1) As String
        Return Fmt(Pnt.X, DecPla) & "," & Fmt(Pnt.Y, DecPla) & "," & Fmt(Pnt.Z, DecPla)
    End Function

    ' A point, rubber-banded from the base when given; Nothing on Enter or Escape.
    Friend Function AskPnt(ByVal PmtStr As String, Optional ByVal BasPnt As Point3d? = Nothing) As Point3d?
        Dim PntOpt As New PromptPointOptions(vbLf & PmtStr) With {.AllowNone = True}
        If BasPnt.HasValue Then PntOpt.UseBasePoint = True : PntOpt.BasePoint = BasPnt.Value
        Dim PntRes As PromptPointResult = ActEdt().GetPoint(PntOpt)
        Return If(PntRes.Status = PromptStatus.OK, PntRes.Value, CType(Nothing, Point3d?))
    End Function

    ''' <summary>InqAreTwo: width, height, perimeter and area of the rectangle between two corners.</summary>
    Public Sub Area2Point()
        Dim PntBeg As Point3d? = AskPnt("DS> First Corner: ")
        If Not PntBeg.HasValue Then Exit Sub
        Dim CorRes As PromptPointResult = ActEdt().GetCorner(New PromptCornerOptions(vbLf & "DS> Other Corner: ", PntBeg.Value))
        If CorRes.Status <> PromptStatus.OK Then Exit Sub
        Dim Wid As Double = Math.Abs(CorRes.Value.X - PntBeg.Value.X), Hgt As Double = Math.Abs(CorRes.Value.Y - PntBeg.Value.Y)
        EchoString(ActEdt, "DS> Width: " & Fmt(Wid) & "  Height: " & Fmt(Hgt) & "  Perimeter: " & Fmt(2 * (Wid + Hgt)) & "  Area: " & Fmt(Wid * Hgt))
    End Sub

    ''' <summary>InqDisHvs: horizontal, vertical and slope distance between two points, with the grade.</summary>
    Public Sub Dist2Point()
        Dim PntBeg As Point3d? = AskPnt("DS> First Point: ")
        If Not PntBeg.HasValue Then Exit Sub
        Dim PntEnd As Point3d? = AskPnt("DS> Second Point: ", PntBeg)
        If Not PntEnd.HasValue Then Exit Sub
        Dim Vec As Vector3d = PntEnd.Value - PntBeg.Value
        Dim Hor As Double = Math.Sqrt(Vec.X ^ 2 + Vec.Y ^ 2)
        EchoString(ActEdt, "DS> Horizontal: " & Fmt(Hor) & "  Vertical: " & Fmt(Vec.Z) & "  Slope: " & Fmt(Vec.Length) &
                   "  Grade: " & If(Hor = 0, "Vertical", Fmt(Vec.Z / Hor * 100, 2) & "%"))
    End Sub

    ''' <summary>InqDisCal: a running total of distances typed or picked (negative ones subtract); Enter ends.</summary>
    Public Sub DistCalculator()
        Dim Tot As Double
        Do
            Dim DisRes As PromptDoubleResult = ActEdt().GetDistance(New PromptDistanceOptions(vbLf & "DS> Distance to add <Total " & Fmt(Tot) & ">: ") With {.AllowNone = True})
            If DisRes.Status <> PromptStatus.OK Then Exit Do
            Tot += DisRes.Value
            EchoString(ActEdt, "DS> " & If(DisRes.Value < 0, "- ", "+ ") & Fmt(Math.Abs(DisRes.Value)) & " = " & Fmt(Tot))
        Loop
        EchoString(ActEdt, "DS> Total Distance: " & Fmt(Tot))
    End Sub

    ''' <summary>InqDisObj: distance along a curve between two points taken onto it, and the straight one.</summary>
    Public Sub DistOnObject()
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Object: ")
        EntOpt.SetRejectMessage(vbLf & "DS> Select a curve only !")
        EntOpt.AddAllowedClass(GetType(Curve), False)
        Dim EntRes As PromptEntityResult = ActEdt().GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PntBeg As Point3d? = AskPnt("DS> First Point on Object: ")
        If Not PntBeg.HasValue Then Exit Sub
        Dim PntEnd As Point3d? = AskPnt("DS> Second Point on Object: ", PntBeg)
        If Not PntEnd.HasValue Then Exit Sub
        Using ThisTrx As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Crv As Curve = CType(ThisTrx.GetObject(EntRes.ObjectId, OpenMode.ForRead), Curve)
            Dim OnBeg As Point3d = Crv.GetClosestPointTo(PntBeg.Value, False), OnEnd As Point3d = Crv.GetClosestPointTo(PntEnd.Value, False)
            Dim DisBeg As Double = Crv.GetDistAtPoint(OnBeg), DisEnd As Double = Crv.GetDistAtPoint(OnEnd)
            EchoString(ActEdt, "DS> Along Object: " & Fmt(Math.Abs(DisEnd - DisBeg)) & "  Straight: " & Fmt(OnBeg.DistanceTo(OnEnd)) &
                       "  From Start: " & Fmt(Math.Min(DisBeg, DisEnd)) & " to " & Fmt(Math.Max(DisBeg, DisEnd)))
            ThisTrx.Commit()
        End Using
    End Sub

    ''' <summary>InqDisPre: the distance between two points and its deltas with 8 places.</summary>
    Public Sub DistPrecision()
        Dim PntBeg As Point3d? = AskPnt("DS> First Point: ")
        If Not PntBeg.HasValue Then Exit Sub
        Dim PntEnd As Point3d? = AskPnt("DS> Second Point: ", PntBeg)
        If Not PntEnd.HasValue Then Exit Sub
        Dim Vec As Vector3d = PntEnd.Value - PntBeg.Value
        EchoString(ActEdt, "DS> Distance: " & Fmt(Vec.Length, 8) & "  Delta X: " & Fmt(Vec.X, 8) & "  Delta Y: " & Fmt(Vec.Y, 8) & "  Delta Z: " & Fmt(Vec.Z, 8))
    End Sub

    ''' <summary>InqCrdPre: the coordinates of each picked point with 8 places, until Enter.</summary>
    Public Sub CoordPrecision()
        Dim WrkPnt As Point3d? = AskPnt("DS> Point: ")
        While WrkPnt.HasValue
            EchoString(ActEdt, "DS> X: " & Fmt(WrkPnt.Value.X, 8) & "  Y: " & Fmt(WrkPnt.Value.Y, 8) & "  Z: " & Fmt(WrkPnt.Value.Z, 8))
            WrkPnt = AskPnt("DS> Point <Enter to end>: ")
        End While
    End Sub

    ''' <summary>
    ''' AU: a distance given in the alternate units (inches in a metric drawing, millimetres otherwise) in
    ''' the drawing's units (INSUNITS; unitless counts as inches).
    ''' </summary>
    Public Sub AltUnits()
        Dim UniMtr As New Dictionary(Of Integer, Double) From {{1, 0.0254}, {2, 0.3048}, {4, 0.001}, {5, 0.01}, {6, 1.0}}
        Dim UniNam As New Dictionary(Of Integer, String) From {{1, "Inches"}, {2, "Feet"}, {4, "Millimeters"}, {5, "Centimeters"}, {6, "Meters"}}
        Dim DwgUni As Integer = SupExtEditor.InsUnits(ActEdt)
        If Not UniMtr.ContainsKey(DwgUni) Then DwgUni = 1
        Dim AltUni As Integer = If(DwgUni >= 4, 1, 4)
        Dim DisRes As PromptDoubleResult = ActEdt().GetDistance(New PromptDistanceOptions(vbLf & "DS> Distance in " & UniNam(AltUni) & ": "))
        If DisRes.Status <> PromptStatus.OK Then Exit Sub
        EchoString(ActEdt, "DS> " & Fmt(DisRes.Value) & " " & UniNam(AltUni) & " = " & Fmt(DisRes.Value * UniMtr(AltUni) / UniMtr(DwgUni)) & " " & UniNam(DwgUni))
    End Sub

    ''' <summary>InqColPts: points picked one after the other until Enter, listed with the length of their path.</summary>
    Public Sub CollectPoints()
        Dim PntLst As New List(Of Point3d)
        Dim WrkPnt As Point3d? = AskPnt("DS> First Point: ")
        While WrkPnt.HasValue
            PntLst.Add(WrkPnt.Value)
            WrkPnt = AskPnt("DS> Next Point <Enter to end>: ", WrkPnt)
        End While
        If PntLst.Count = 0 Then Exit Sub
        For Idx As Integer = 0 To PntLst.Count - 1
            EchoString(ActEdt, "DS> " & (Idx + 1) & ": " & FmtPnt(PntLst(Idx)))
        Next
        EchoString(ActEdt, "DS> Points: " & PntLst.Count & "  Path Length: " & Fmt(Enumerable.Range(1, PntLst.Count - 1).Sum(Function(Idx) PntLst(Idx - 1).DistanceTo(PntLst(Idx)))))
    End Sub

End Module
