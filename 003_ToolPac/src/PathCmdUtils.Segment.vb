Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Path segments and direction: a segment's length adjusted or its arc straightened, paths
''' reversed, closed paths set to run clockwise or counterclockwise.
''' </summary>
Partial Public Module PathCmdUtils

    ''' <summary>The object ids of the paths (of the given DXF types) the user selects; Nothing when none.</summary>
    Private Function PthSelect(ByVal TypLst As String) As ObjectId()
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, TypLst)}))
        Return If(SelRes.Status = PromptStatus.OK, SelRes.Value.GetObjectIds, Nothing)
    End Function

    ''' <summary>A polyline the user picks (3D ones too when Use3d), with the point picked on it.</summary>
    Private Function PthPick(ByVal PmtStr As String, ByVal Use3d As Boolean) As PromptEntityResult
        Dim EntOpt As New PromptEntityOptions(vbCrLf & PmtStr)
        EntOpt.SetRejectMessage(vbCrLf & "DS> Select Only Polylines !!!")
        EntOpt.AddAllowedClass(GetType(Polyline), True)
        EntOpt.AddAllowedClass(GetType(Polyline2d), True)
        If Use3d Then EntOpt.AddAllowedClass(GetType(Polyline3d), True)
        EntOpt.AllowNone = True
        Return ActEdt.GetEntity(EntOpt)
    End Function

    ''' <summary>
    ''' Reverses a path open for write: its vertices in the other order, each arc's bulge negated.
    ''' A closed path keeps its first vertex.
    ''' </summary>
    Private Sub PthReverse(ByVal PthCrv As Curve)
        Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv)
        Dim VtxCnt As Integer = VtxLst.Count, SftIdx As Integer = If(PthCrv.Closed, 0, 1)
        Dim NewLst As New List(Of Vertex3d)
        For Idx As Integer = 0 To VtxCnt - 1
            ' New segment Idx is the old segment that ends at the new vertex, walked backwards.
            NewLst.Add(New Vertex3d(VtxLst((2 * VtxCnt - SftIdx - Idx) Mod VtxCnt).Point, -VtxLst((2 * VtxCnt - SftIdx - 1 - Idx) Mod VtxCnt).Bulge))
        Next
        SetData(PthCrv, NewLst)
    End Sub

    ''' <summary>
    ''' Sets the length of picked polyline segments: the segment's end vertex moves along its chord,
    ''' so an arc keeps its bulge. Repeats until Enter.
    ''' </summary>
    Public Sub Segment()
        SetCommandHelp(ActEdt, "")
        Do
            Dim EntRes As PromptEntityResult = PthPick("DS> Select Path Segment to Adjust:", True)
            If EntRes.Status <> PromptStatus.OK Then Exit Do
            Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim PthCrv As Curve = DirectCast(Trn.GetObject(EntRes.ObjectId, OpenMode.ForWrite), Curve)
                Dim SegIdx As Integer = CInt(SupExtCurve.Segment(PthCrv, EntRes.PickedPoint))
                Dim OldLen As Double = PthCrv.GetDistanceAtParameter(SegIdx + 1) - PthCrv.GetDistanceAtParameter(SegIdx)
                Dim LenOpt As New PromptDistanceOptions(vbCrLf & "DS> New Segment Length:") With {.AllowNegative = False, .AllowZero = False, .DefaultValue = OldLen}
                Dim LenRes As PromptDoubleResult = ActEdt.GetDistance(LenOpt)
                If LenRes.Status <> PromptStatus.OK Then Exit Do
                Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv)
                Dim EndIdx As Integer = (SegIdx + 1) Mod VtxLst.Count
                Dim BegPnt As Point3d = VtxLst(SegIdx).Point
                VtxLst(EndIdx).Point = BegPnt + BegPnt.GetVectorTo(VtxLst(EndIdx).Point) * (LenRes.Value / OldLen)
                SetData(PthCrv, VtxLst)
                Trn.Commit()
                EchoString(ActEdt, "DS> Segment (" & CStr(SegIdx + 1) & ") Length " & Format(OldLen, "0.000") & " -> " & Format(LenRes.Value, "0.000"), True)
            End Using
        Loop
    End Sub

    ''' <summary>Reverses the direction of the selected lines, polylines and splines.</summary>
    Public Sub Reverse()
        SetCommandHelp(ActEdt, "")
        Dim PthIds As ObjectId() = PthSelect("LINE,LWPOLYLINE,POLYLINE,SPLINE")
        If PthIds Is Nothing Then Exit Sub
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each PthId As ObjectId In PthIds
                PthReverse(DirectCast(Trn.GetObject(PthId, OpenMode.ForWrite), Curve))
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> Reversed " & CStr(PthIds.Length) & " Path(s)", True)
    End Sub

    ''' <summary>Makes picked arc segments of polylines straight (bulge 0). Repeats until Enter.</summary>
    Public Sub Straighten()
        SetCommandHelp(ActEdt, "")
        Do
            Dim EntRes As PromptEntityResult = PthPick("DS> Select Arc Segment to Straighten:", False)
            If EntRes.Status <> PromptStatus.OK Then Exit Do
            Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim PthCrv As Curve = DirectCast(Trn.GetObject(EntRes.ObjectId, OpenMode.ForWrite), Curve)
                Dim SegIdx As Integer = CInt(SupExtCurve.Segment(PthCrv, EntRes.PickedPoint))
                Dim VtxLst As List(Of Vertex3d) = GetData(PthCrv)
                If VtxLst(SegIdx).Bulge = 0 Then
                    EchoString(ActEdt, "DS> Segment (" & CStr(SegIdx + 1) & ") Is Already Straight", True)
                Else
                    VtxLst(SegIdx).Bulge = 0
                    SetData(PthCrv, VtxLst)
                    Trn.Commit()
                    EchoString(ActEdt, "DS> Straightened Segment (" & CStr(SegIdx + 1) & ")", True)
                End If
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' Reverses those selected polylines that do not run the chosen way round (judged in plan on
    ''' the path with its arcs followed).
    ''' </summary>
    Public Sub SetClkWise()
        SetCommandHelp(ActEdt, "")
        Const RegSec As String = "PthSetClk"
        Dim PthIds As ObjectId() = PthSelect("LWPOLYLINE,POLYLINE")
        If PthIds Is Nothing Then Exit Sub
        Dim KeyOpt As New PromptKeywordOptions(vbCrLf & "DS> Path Direction:")
        KeyOpt.Keywords.Add("Clockwise")
        KeyOpt.Keywords.Add("Counterclockwise")
        KeyOpt.Keywords.Default = RegGetValue("ToolPac", RegSec, "DirOpt", "Clockwise")
        Dim KeyRes As PromptResult = ActEdt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK Then Exit Sub
        RegPutValue("ToolPac", RegSec, "DirOpt", KeyRes.StringResult)
        Dim RevCnt As Integer = 0
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each PthId As ObjectId In PthIds
                Dim PthCrv As Curve = DirectCast(Trn.GetObject(PthId, OpenMode.ForWrite), Curve)
                If SupExtPoint3d.Clockwise(SupExtCurve.Points(PthCrv, New PointParms(-1))) <> (KeyRes.StringResult = "Clockwise") Then
                    PthReverse(PthCrv)
                    RevCnt += 1
                End If
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> Reversed " & CStr(RevCnt) & " of " & CStr(PthIds.Length) & " Path(s)", True)
    End Sub

End Module
