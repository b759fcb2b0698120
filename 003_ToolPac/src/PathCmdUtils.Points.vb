Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Transparent point commands on paths: the quarter point of a curve nearest the pick, the point at
''' a station and offset, a path's vertices followed one by one. The point found becomes the last
''' point, so the running command takes it as "@".
''' </summary>
Partial Public Module PathCmdUtils

    ''' <summary>Makes the point the last point and shows it.</summary>
    Private Sub PthPointOut(ByVal PntTxt As String, ByVal Pnt As Point3d)
        Core.Application.SetSystemVariable("LASTPOINT", Pnt)
        Dim DecFmt As String = "F" & Decimals(ActEdt)
        EchoString(ActEdt, "DS> " & PntTxt & ": " & Pnt.X.ToString(DecFmt, PthInv) & "," & Pnt.Y.ToString(DecFmt, PthInv) & "," & Pnt.Z.ToString(DecFmt, PthInv) & " (@ to use)")
    End Sub

    ''' <summary>The start, quarter, middle, three-quarter or end point (by length) of a curve nearest the point picked on it.</summary>
    Public Sub QuarterSnap()
        Dim EntRes As PromptEntityResult = PthCurve("DS> Select Arc or Path Near Quarter:")
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CrvObj As Curve = EntRes.ObjectId.GetObject(OpenMode.ForRead)
            Dim PikPnt As Point3d = CrvObj.GetClosestPointTo(EntRes.PickedPoint, False)
            Dim QtrPnt As Point3d = Enumerable.Range(0, 5).Select(Function(QtrIdx) PointAtPerc(CrvObj, QtrIdx / 4, True)).
                OrderBy(Function(Pnt) Pnt.DistanceTo(PikPnt)).First
            PthPointOut("Quarter Point", QtrPnt)
        End Using
    End Sub

    ''' <summary>The point at a station (distance along a path) and an offset from it, right positive.</summary>
    Public Sub PntStaOffset()
        Dim EntRes As PromptEntityResult = PthCurve("DS> Select Path:")
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CrvObj As Curve = EntRes.ObjectId.GetObject(OpenMode.ForRead)
            Dim CrvLen As Double = CrvObj.GetDistanceAtParameter(CrvObj.EndParam)
            Dim StaOpt As New PromptDistanceOptions(vbCrLf & "DS> Station:") With {.AllowNegative = False}
            Dim StaRes As PromptDoubleResult = ActEdt.GetDistance(StaOpt)
            If StaRes.Status <> PromptStatus.OK Then Exit Sub
            If StaRes.Value > CrvLen Then EchoString(ActEdt, "DS> Station Beyond Path Length " & CrvLen.ToString(PthInv)) : Exit Sub
            Dim OfsOpt As New PromptDistanceOptions(vbCrLf & "DS> Offset (Right +):") With {.DefaultValue = 0, .AllowNegative = True}
            Dim OfsRes As PromptDoubleResult = ActEdt.GetDistance(OfsOpt)
            If OfsRes.Status <> PromptStatus.OK Then Exit Sub
            ' The direction there, from two points a hair before and after the station.
            Dim StpLen As Double = CrvLen * 0.000001
            Dim DirVec As Vector3d = CrvObj.GetPointAtDist(Math.Max(StaRes.Value - StpLen, 0)).GetVectorTo(CrvObj.GetPointAtDist(Math.Min(StaRes.Value + StpLen, CrvLen)))
            Dim RgtVec As Vector3d = New Vector3d(DirVec.Y, -DirVec.X, 0).GetNormal
            PthPointOut("Station Point", CrvObj.GetPointAtDist(StaRes.Value) + RgtVec * OfsRes.Value)
        End Using
    End Sub

    ''' <summary>Steps through a path's vertices (Next, Previous), marking each and making it the last point, until Exit.</summary>
    Public Sub Follow()
        Dim EntRes As PromptEntityResult = PthCurve("DS> Select Path to Follow:")
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim VtxLst As List(Of Point3d)
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            VtxLst = DirectCast(EntRes.ObjectId.GetObject(OpenMode.ForRead), Curve).Points
        End Using
        Dim VtxIdx As Integer = 0
        Do
            GrMarker(VtxLst(VtxIdx), 1)
            PthPointOut("Vertex " & VtxIdx + 1 & " of " & VtxLst.Count, VtxLst(VtxIdx))
            Dim KwdOpt As New PromptKeywordOptions(vbCrLf & "DS> Follow:")
            KwdOpt.Keywords.Add("Next") : KwdOpt.Keywords.Add("Previous") : KwdOpt.Keywords.Add("Exit")
            KwdOpt.Keywords.Default = "Next"
            Dim KwdRes As PromptResult = ActEdt.GetKeywords(KwdOpt)
            If KwdRes.Status <> PromptStatus.OK OrElse KwdRes.StringResult = "Exit" Then Exit Do
            VtxIdx = (VtxIdx + If(KwdRes.StringResult = "Next", 1, VtxLst.Count - 1)) Mod VtxLst.Count
        Loop
        ActEdt.Regen()
    End Sub

End Module
