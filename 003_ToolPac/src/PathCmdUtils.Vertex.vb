Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Path vertices: added to keep a maximum spacing, filleted, inserted on the path, graded in a
''' straight line, tagged with numbers and weeded where they add nothing to the shape.
''' </summary>
Partial Public Module PathCmdUtils

    ''' <summary>A distance the user gives, offered and kept in the registry under RegSec/RegKey.</summary>
    Private Function PthDistance(ByVal PmtStr As String, ByVal RegSec As String, ByVal RegKey As String, ByVal DefVal As Double, ByVal AlwZer As Boolean) As PromptDoubleResult
        Dim DstOpt As New PromptDistanceOptions(vbCrLf & PmtStr) With {.AllowNegative = False, .AllowZero = AlwZer, .DefaultValue = RegGetValue("ToolPac", RegSec, RegKey, DefVal)}
        Dim DstRes As PromptDoubleResult = ActEdt.GetDistance(DstOpt)
        If DstRes.Status = PromptStatus.OK Then RegPutValue("ToolPac", RegSec, RegKey, DstRes.Value)
        Return DstRes
    End Function

    ''' <summary>
    ''' Adds vertices to the selected polylines so no segment is longer than the spacing: each
    ''' longer segment is split into equal parts (an arc into arcs of equal angle).
    ''' </summary>
    Public Sub Densify()
        SetCommandHelp(ActEdt, "")
        Dim PthIds As ObjectId() = PthSelect("LWPOLYLINE,POLYLINE")
        If PthIds Is Nothing Then Exit Sub
        Dim SpcRes As PromptDoubleResult = PthDistance("DS> Maximum Vertex Spacing:", "PthVtxDen", "MaxSpc", 10.0, False)
        If SpcRes.Status <> PromptStatus.OK Then Exit Sub
        Dim AddCnt As Integer = 0
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each PthId As ObjectId In PthIds
                Dim PthCrv As Curve = DirectCast(Trn.GetObject(PthId, OpenMode.ForWrite), Curve)
                Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv), NewLst As New List(Of Vertex3d)
                For Idx As Integer = 0 To VtxLst.Count - 1
                    Dim DstBeg As Double = PthCrv.GetDistanceAtParameter(Idx)
                    Dim SegLen As Double = If(Idx < VtxLst.Count - 1 OrElse PthCrv.Closed, PthCrv.GetDistanceAtParameter(Idx + 1) - DstBeg, 0)
                    Dim SegCnt As Integer = Math.Max(1, CInt(Math.Ceiling(SegLen / SpcRes.Value - 0.000000001)))
                    Dim SubBul As Double = Math.Tan(Math.Atan(VtxLst(Idx).Bulge) / SegCnt)
                    NewLst.Add(New Vertex3d(VtxLst(Idx).Point, SubBul))
                    For StpIdx As Integer = 1 To SegCnt - 1
                        NewLst.Add(New Vertex3d(PthCrv.GetPointAtDist(DstBeg + SegLen * StpIdx / SegCnt), SubBul))
                    Next
                Next
                AddCnt += NewLst.Count - VtxLst.Count
                SetData(PthCrv, NewLst)
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> Added " & CStr(AddCnt) & " Vertices to " & CStr(PthIds.Length) & " Path(s)", True)
    End Sub

    ''' <summary>
    ''' Rounds the picked vertex of a polyline with an arc of the given radius, tangent to both of
    ''' its (straight) segments. Repeats until Enter.
    ''' </summary>
    Public Sub Fillet()
        SetCommandHelp(ActEdt, "")
        Do
            Dim EntRes As PromptEntityResult = PthPick("DS> Select Path Vertex to Fillet:", False)
            If EntRes.Status <> PromptStatus.OK Then Exit Do
            Dim RadRes As PromptDoubleResult = PthDistance("DS> Fillet Radius:", "PthVtxFil", "FilRad", 1.0, False)
            If RadRes.Status <> PromptStatus.OK Then Exit Do
            Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim PthCrv As Curve = DirectCast(Trn.GetObject(EntRes.ObjectId, OpenMode.ForWrite), Curve)
                Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv)
                Dim VtxCnt As Integer = VtxLst.Count
                ' CInt rounds the parameter of the picked point to the nearest vertex.
                Dim VtxIdx As Integer = CInt(PthCrv.GetParameterAtPoint(PthCrv.GetClosestPointTo(EntRes.PickedPoint, False))) Mod VtxCnt
                Dim PrvIdx As Integer = (VtxIdx + VtxCnt - 1) Mod VtxCnt, NxtIdx As Integer = (VtxIdx + 1) Mod VtxCnt
                Dim VtxPnt As Point3d = VtxLst(VtxIdx).Point
                Dim Dir1 As Vector3d = VtxPnt.GetVectorTo(VtxLst(PrvIdx).Point), Dir2 As Vector3d = VtxPnt.GetVectorTo(VtxLst(NxtIdx).Point)
                Dim HlfAng As Double = Math.Acos(Math.Max(-1, Math.Min(1, Dir1.GetNormal.DotProduct(Dir2.GetNormal)))) / 2
                Dim TanLen As Double = RadRes.Value / Math.Tan(HlfAng)
                If Not PthCrv.Closed AndAlso (VtxIdx = 0 OrElse VtxIdx = VtxCnt - 1) Then
                    EchoString(ActEdt, "DS> Cannot Fillet an End Vertex !!!", True)
                ElseIf VtxLst(PrvIdx).Bulge <> 0 OrElse VtxLst(VtxIdx).Bulge <> 0 Then
                    EchoString(ActEdt, "DS> Both Segments at the Vertex Must Be Straight !!!", True)
                ElseIf TanLen > Dir1.Length OrElse TanLen > Dir2.Length Then
                    EchoString(ActEdt, "DS> Radius Too Large for the Vertex Segments !!!", True)
                Else
                    ' The arc turns through 180 degrees less the vertex angle, with a positive
                    ' bulge where the path turns left (counterclockwise).
                    Dim BlgVal As Double = Math.Tan((Math.PI - 2 * HlfAng) / 4) * If(Dir1.CrossProduct(Dir2).Z < 0, 1, -1)
                    VtxLst(VtxIdx) = New Vertex3d(VtxPnt + Dir1.GetNormal * TanLen, BlgVal)
                    VtxLst.Insert(VtxIdx + 1, New Vertex3d(VtxPnt + Dir2.GetNormal * TanLen))
                    SetData(PthCrv, VtxLst)
                    Trn.Commit()
                    EchoString(ActEdt, "DS> Filleted Vertex (" & CStr(VtxIdx + 1) & ") Radius " & Format(RadRes.Value, "0.000"), True)
                End If
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' Adds a vertex on a polyline where it is picked, without changing its shape (an arc is split
    ''' into two arcs). Repeats until Enter.
    ''' </summary>
    Public Sub Insert()
        SetCommandHelp(ActEdt, "")
        Do
            Dim EntRes As PromptEntityResult = PthPick("DS> Select Path at Point to Insert Vertex:", True)
            If EntRes.Status <> PromptStatus.OK Then Exit Do
            Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim PthCrv As Curve = DirectCast(Trn.GetObject(EntRes.ObjectId, OpenMode.ForWrite), Curve)
                Dim InsPnt As Point3d = PthCrv.GetClosestPointTo(EntRes.PickedPoint, False)
                Dim SegIdx As Integer = CInt(SupExtCurve.Segment(PthCrv, InsPnt))
                Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv)
                Dim DstBeg As Double = PthCrv.GetDistanceAtParameter(SegIdx)
                Dim SegFrc As Double = (PthCrv.GetDistAtPoint(InsPnt) - DstBeg) / (PthCrv.GetDistanceAtParameter(SegIdx + 1) - DstBeg)
                Dim SegAng As Double = 4 * Math.Atan(VtxLst(SegIdx).Bulge)
                VtxLst(SegIdx).Bulge = Math.Tan(SegAng * SegFrc / 4)
                VtxLst.Insert(SegIdx + 1, New Vertex3d(InsPnt, Math.Tan(SegAng * (1 - SegFrc) / 4)))
                SetData(PthCrv, VtxLst)
                Trn.Commit()
                EchoString(ActEdt, "DS> Inserted Vertex (" & CStr(SegIdx + 2) & ") at " & InsPnt.ToString, True)
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' Sets the elevations of the inner vertices of the selected 3D polylines on a straight grade
    ''' from the first vertex's to the last's, by distance in plan.
    ''' </summary>
    Public Sub Linear()
        SetCommandHelp(ActEdt, "")
        Dim PthIds As ObjectId() = PthSelect("POLYLINE")
        If PthIds Is Nothing Then Exit Sub
        Dim GrdCnt As Integer = 0
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each PthId As ObjectId In PthIds
                Dim PthCrv As Polyline3d = TryCast(Trn.GetObject(PthId, OpenMode.ForWrite), Polyline3d)
                If PthCrv Is Nothing Then Continue For
                Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv)
                Dim RunDst As New List(Of Double) From {0}
                For Idx As Integer = 1 To VtxLst.Count - 1
                    RunDst.Add(RunDst.Last + SupExtPoint3d.DistanceTo(VtxLst(Idx - 1).Point, VtxLst(Idx).Point, False))
                Next
                Dim BegElv As Double = VtxLst.First.Point.Z, EndElv As Double = VtxLst.Last.Point.Z
                For Idx As Integer = 1 To VtxLst.Count - 2
                    Dim VtxPnt As Point3d = VtxLst(Idx).Point
                    VtxLst(Idx).Point = New Point3d(VtxPnt.X, VtxPnt.Y, BegElv + (EndElv - BegElv) * RunDst(Idx) / RunDst.Last)
                Next
                SetData(PthCrv, VtxLst)
                GrdCnt += 1
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> Graded " & CStr(GrdCnt) & " 3D Polyline(s)", True)
    End Sub

    ''' <summary>
    ''' Tags the vertices of the selected paths with text at each vertex: the prefix and a number
    ''' counting on from the start number, in the current space and text size.
    ''' </summary>
    Public Sub TagEdit()
        SetCommandHelp(ActEdt, "")
        Const RegSec As String = "PthVtxTag"
        Dim PthIds As ObjectId() = PthSelect("LINE,LWPOLYLINE,POLYLINE,SPLINE")
        If PthIds Is Nothing Then Exit Sub
        Dim PfxOpt As New PromptStringOptions(vbCrLf & "DS> Tag Prefix:") With {.AllowSpaces = False, .DefaultValue = RegGetValue("ToolPac", RegSec, "TagPfx", "P")}
        Dim PfxRes As PromptResult = ActEdt.GetString(PfxOpt)
        If PfxRes.Status <> PromptStatus.OK Then Exit Sub
        Dim NumOpt As New PromptIntegerOptions(vbCrLf & "DS> Starting Number:") With {.AllowNegative = False, .DefaultValue = RegGetValue("ToolPac", RegSec, "TagNum", 1)}
        Dim NumRes As PromptIntegerResult = ActEdt.GetInteger(NumOpt)
        If NumRes.Status <> PromptStatus.OK Then Exit Sub
        RegPutValue("ToolPac", RegSec, "TagPfx", PfxRes.StringResult)
        Dim TagNum As Integer = NumRes.Value
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim SpcRec As BlockTableRecord = ActSpc()
            For Each PthId As ObjectId In PthIds
                For Each VtxObj As Vertex3d In GetData(DirectCast(Trn.GetObject(PthId, OpenMode.ForRead), Entity))
                    Dim TagTxt As New DBText With {.Position = VtxObj.Point, .Height = TextSize(ActEdt), .TextString = PfxRes.StringResult & CStr(TagNum)}
                    SpcRec.AppendEntity(TagTxt)
                    Trn.AddNewlyCreatedDBObject(TagTxt, True)
                    TagNum += 1
                Next
            Next
            Trn.Commit()
        End Using
        RegPutValue("ToolPac", RegSec, "TagNum", TagNum)
        EchoString(ActEdt, "DS> Tagged " & CStr(TagNum - NumRes.Value) & " Vertices", True)
    End Sub

    ''' <summary>Distance from Pnt to the line segment Pnt1-Pnt2.</summary>
    Private Function PthOffset(ByVal Pnt As Point3d, ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d) As Double
        Dim SegVec As Vector3d = Pnt1.GetVectorTo(Pnt2)
        If SegVec.Length = 0 Then Return Pnt.DistanceTo(Pnt1)
        Dim SegFrc As Double = Math.Max(0, Math.Min(1, Pnt1.GetVectorTo(Pnt).DotProduct(SegVec) / SegVec.DotProduct(SegVec)))
        Return Pnt.DistanceTo(Pnt1 + SegVec * SegFrc)
    End Function

    ''' <summary>
    ''' Removes the inner vertices of the selected polylines that lie within the tolerance of the
    ''' straight line from the last vertex kept to the next one (both segments straight).
    ''' </summary>
    Public Sub Weed()
        SetCommandHelp(ActEdt, "")
        Dim PthIds As ObjectId() = PthSelect("LWPOLYLINE,POLYLINE")
        If PthIds Is Nothing Then Exit Sub
        Dim TolRes As PromptDoubleResult = PthDistance("DS> Weed Tolerance (Offset from Line):", "PthVtxWed", "WedTol", 0.01, True)
        If TolRes.Status <> PromptStatus.OK Then Exit Sub
        Dim DelCnt As Integer = 0
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each PthId As ObjectId In PthIds
                Dim PthCrv As Curve = DirectCast(Trn.GetObject(PthId, OpenMode.ForWrite), Curve)
                Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv)
                If VtxLst.Count < 3 Then Continue For
                Dim NewLst As New List(Of Vertex3d) From {VtxLst(0)}
                For Idx As Integer = 1 To VtxLst.Count - 2
                    Dim PrvVtx As Vertex3d = NewLst.Last, CurVtx As Vertex3d = VtxLst(Idx)
                    If PrvVtx.Bulge = 0 AndAlso CurVtx.Bulge = 0 AndAlso PthOffset(CurVtx.Point, PrvVtx.Point, VtxLst(Idx + 1).Point) <= TolRes.Value Then Continue For
                    NewLst.Add(CurVtx)
                Next
                NewLst.Add(VtxLst.Last)
                DelCnt += VtxLst.Count - NewLst.Count
                SetData(PthCrv, NewLst)
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> Removed " & CStr(DelCnt) & " Vertices", True)
    End Sub

End Module
