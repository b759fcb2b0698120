Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>Hatch commands: buffers around curves, patterns made from lines, boundaries back from hatches, current settings.</summary>
Public Module HatchCmdUtils

    Private ReadOnly HatInv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ''' <summary>A new hatch in the current pattern settings (HPNAME, HPSCALE, HPANG) added to the space.</summary>
    Private Function NewHatch(ByVal Btr As BlockTableRecord, ByVal Trn As Transaction, ByVal PrpEnt As Entity) As Hatch
        Dim HatObj As New Hatch
        HatObj.SetDatabaseDefaults()
        HatObj.SetPropertiesFrom(PrpEnt)
        Btr.AppendEntity(HatObj)
        Trn.AddNewlyCreatedDBObject(HatObj, True)
        ' Scale and angle first: the pattern takes them when it is set.
        HatObj.PatternScale = CDbl(Core.Application.GetSystemVariable("HPSCALE"))
        HatObj.PatternAngle = CDbl(Core.Application.GetSystemVariable("HPANG"))
        HatObj.SetHatchPattern(HatchPatternType.PreDefined, CStr(Core.Application.GetSystemVariable("HPNAME")))
        Return HatObj
    End Function

    ''' <summary>
    ''' Offsets the selected curves by the distance to both sides and hatches the band between: a
    ''' closed curve gives two loops, an open one a closed outline along the left side and back
    ''' along the right. The outlines are kept.
    ''' </summary>
    Public Sub BufferOffset()
        SetCommandHelp(ActEdt, "")
        Const RegKey As String = "HatBufOfs"
        Dim DstOpt As New PromptDistanceOptions(vbCrLf & "DS> Buffer Distance:")
        DstOpt.DefaultValue = GenRegistry.RegGetValue("ToolPac", RegKey, "BufDis", 1.0)
        DstOpt.AllowNegative = False : DstOpt.AllowZero = False
        Dim DstRes As PromptDoubleResult = ActEdt.GetDistance(DstOpt)
        If DstRes.Status <> PromptStatus.OK Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", RegKey, "BufDis", DstRes.Value)
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "ARC,CIRCLE,LINE,LWPOLYLINE,POLYLINE")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim BufCnt As Integer = 0
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each CrvOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CrvObj As Curve = CrvOid.GetObject(OpenMode.ForRead)
                Dim LftIds As List(Of ObjectId) = SupExtCurve.Offsets(CrvObj, "N", DstRes.Value, 0)
                Dim RgtIds As List(Of ObjectId) = SupExtCurve.Offsets(CrvObj, "R", DstRes.Value, 0)
                If LftIds.Count = 0 OrElse RgtIds.Count = 0 Then Continue For
                Dim Btr As BlockTableRecord = CrvObj.OwnerId.GetObject(OpenMode.ForWrite)
                Dim LopIds As New List(Of ObjectId)
                If CrvObj.Closed Then
                    LopIds.Add(LftIds(0)) : LopIds.Add(RgtIds(0))
                Else
                    ' The right side runs backwards, so each of its segments takes the bulge of the one before it, negated.
                    Dim LftVtx As List(Of Vertex3d) = GenFigures.GetData(LftIds(0).GetObject(OpenMode.ForRead))
                    Dim RgtVtx As List(Of Vertex3d) = GenFigures.GetData(RgtIds(0).GetObject(OpenMode.ForRead))
                    Dim OutVtx As New List(Of Vertex3d)
                    For VtxIdx As Integer = 0 To LftVtx.Count - 1
                        OutVtx.Add(New Vertex3d(LftVtx(VtxIdx).Point, If(VtxIdx < LftVtx.Count - 1, LftVtx(VtxIdx).Bulge, 0)))
                    Next
                    For VtxIdx As Integer = RgtVtx.Count - 1 To 0 Step -1
                        OutVtx.Add(New Vertex3d(RgtVtx(VtxIdx).Point, If(VtxIdx > 0, -RgtVtx(VtxIdx - 1).Bulge, 0)))
                    Next
                    Dim OutPln As New Polyline
                    OutPln.SetDatabaseDefaults()
                    OutPln.SetPropertiesFrom(CrvObj)
                    LopIds.Add(Btr.AppendEntity(OutPln))
                    Trn.AddNewlyCreatedDBObject(OutPln, True)
                    GenFigures.SetData(OutPln, OutVtx)
                    OutPln.Closed = True
                    LftIds(0).GetObject(OpenMode.ForWrite).Erase()
                    RgtIds(0).GetObject(OpenMode.ForWrite).Erase()
                End If
                Dim HatObj As Hatch = NewHatch(Btr, Trn, CrvObj)
                For Each LopOid As ObjectId In LopIds
                    HatObj.AppendLoop(If(LopOid = LopIds(0), HatchLoopTypes.Outermost, HatchLoopTypes.Default), New ObjectIdCollection({LopOid}))
                Next
                HatObj.EvaluateHatch(True)
                BufCnt += 1
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & BufCnt & " Buffer(s) Hatched")
    End Sub

    ''' <summary>
    ''' Writes a hatch pattern file from the selected lines drawn in one rectangular tile: each line
    ''' becomes a family (angle, origin, shift and spacing, dash and gap) that repeats with the tile.
    ''' A line whose angle never repeats inside the tile is skipped.
    ''' </summary>
    Public Sub MakePattern()
        SetCommandHelp(ActEdt, "")
        Const RegKey As String = "HatPatGen"
        Dim NamOpt As New PromptStringOptions(vbCrLf & "DS> Pattern Name:")
        NamOpt.DefaultValue = GenRegistry.RegGetValue("ToolPac", RegKey, "PatNam", "")
        Dim NamRes As PromptResult = ActEdt.GetString(NamOpt)
        If NamRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PatNam As String = NamRes.StringResult.Trim
        If PatNam = "" Then EchoString(ActEdt, "DS> No Pattern Name Given") : Exit Sub
        Dim BasRes As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbCrLf & "DS> Tile Lower Left Corner:"))
        If BasRes.Status <> PromptStatus.OK Then Exit Sub
        Dim CorRes As PromptPointResult = ActEdt.GetCorner(New PromptCornerOptions(vbCrLf & "DS> Tile Upper Right Corner:", BasRes.Value))
        If CorRes.Status <> PromptStatus.OK Then Exit Sub
        Dim TilWid As Double = CorRes.Value.X - BasRes.Value.X, TilHgt As Double = CorRes.Value.Y - BasRes.Value.Y
        If TilWid <= 0 OrElse TilHgt <= 0 Then EchoString(ActEdt, "DS> Tile Corner Must Lie Up and Right of the Base") : Exit Sub
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "LINE")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim FilOpt As New PromptStringOptions(vbCrLf & "DS> Pattern File:") With {.AllowSpaces = True}
        FilOpt.DefaultValue = Path.Combine(Prefix(ActEdt), PatNam & ".pat")
        Dim FilRes As PromptResult = ActEdt.GetString(FilOpt)
        If FilRes.Status <> PromptStatus.OK Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", RegKey, "PatNam", PatNam)
        Dim PatLst As New List(Of String) From {"*" & PatNam & ", made from " & SelRes.Value.GetObjectIds.Length & " line(s)"}
        Dim SkpCnt As Integer = 0
        Dim Num = Function(Val As Double) Math.Round(Val, 8).ToString("0.########", HatInv)
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each LinOid As ObjectId In SelRes.Value.GetObjectIds
                Dim LinObj As Line = LinOid.GetObject(OpenMode.ForRead)
                Dim BegPnt As Point3d = LinObj.StartPoint, EndPnt As Point3d = LinObj.EndPoint
                ' Each family runs at 0 to 180 degrees; a line drawn the other way starts at its end.
                Dim LinAng As Double = Math.Atan2(EndPnt.Y - BegPnt.Y, EndPnt.X - BegPnt.X)
                If LinAng < -0.000000001 OrElse LinAng >= Math.PI - 0.000000001 Then
                    Dim TmpPnt As Point3d = BegPnt : BegPnt = EndPnt : EndPnt = TmpPnt
                    LinAng = Math.Atan2(EndPnt.Y - BegPnt.Y, EndPnt.X - BegPnt.X)
                End If
                Dim DirX As Double = Math.Cos(LinAng), DirY As Double = Math.Sin(LinAng)
                ' The line repeats along itself after the shortest tile step that runs in its direction.
                Dim PrdLen As Double = 0
                For ColCnt As Integer = 0 To 20
                    For RowCnt As Integer = -20 To 20
                        Dim StpX As Double = ColCnt * TilWid, StpY As Double = RowCnt * TilHgt, StpLen As Double = Math.Sqrt(StpX * StpX + StpY * StpY)
                        If StpLen = 0 OrElse Math.Abs(StpX * DirY - StpY * DirX) > 0.000001 * StpLen Then Continue For
                        If PrdLen = 0 OrElse StpLen < PrdLen Then PrdLen = StpLen
                    Next
                Next
                If PrdLen = 0 Then SkpCnt += 1 : Continue For
                ' Neighbouring lines lie one tile step away: up, or across for vertical lines.
                Dim NxtX As Double = If(Math.Abs(DirX) < 0.000001, TilWid, 0), NxtY As Double = If(Math.Abs(DirX) < 0.000001, 0, TilHgt)
                Dim PatRow As String = String.Join(",", {Num(LinAng * 180 / Math.PI), Num(BegPnt.X - BasRes.Value.X), Num(BegPnt.Y - BasRes.Value.Y),
                    Num(NxtX * DirX + NxtY * DirY), Num(NxtY * DirX - NxtX * DirY)})
                Dim LinLen As Double = BegPnt.DistanceTo(EndPnt)
                If PrdLen - LinLen > 0.000001 Then PatRow &= "," & Num(LinLen) & "," & Num(LinLen - PrdLen)
                PatLst.Add(PatRow)
            Next
        End Using
        File.WriteAllLines(FilRes.StringResult, PatLst)
        EchoString(ActEdt, "DS> Pattern " & PatNam & " Written to " & FilRes.StringResult & " (" & PatLst.Count - 1 & " line(s), " & SkpCnt & " skipped)")
    End Sub

    ''' <summary>Adds a closed polyline along each loop of the selected hatches, in the hatch's properties.</summary>
    Public Sub RestoreBounds()
        SetCommandHelp(ActEdt, "")
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "HATCH")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim BndCnt As Integer = 0
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each HatOid As ObjectId In SelRes.Value.GetObjectIds
                Dim HatObj As Hatch = HatOid.GetObject(OpenMode.ForRead)
                Dim Btr As BlockTableRecord = HatObj.OwnerId.GetObject(OpenMode.ForWrite)
                For LopIdx As Integer = 0 To HatObj.NumberOfLoops - 1
                    Dim LopObj As HatchLoop = HatObj.GetLoopAt(LopIdx)
                    ' A loop of separate edges (lines, arcs) holds no vertex list to rebuild from.
                    If Not LopObj.IsPolyline Then Continue For
                    Dim BndPln As New Polyline
                    BndPln.SetPropertiesFrom(HatObj)
                    For Each BlgVtx As BulgeVertex In LopObj.Polyline
                        BndPln.AddVertexAt(BndPln.NumberOfVertices, BlgVtx.Vertex, BlgVtx.Bulge, 0, 0)
                    Next
                    BndPln.Closed = True
                    BndPln.Elevation = HatObj.Elevation
                    Btr.AppendEntity(BndPln)
                    Trn.AddNewlyCreatedDBObject(BndPln, True)
                    BndCnt += 1
                Next
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & BndCnt & " Boundary(s) Restored")
    End Sub

    ''' <summary>Makes the pattern, scale and angle of the selected hatch the current hatch settings.</summary>
    Public Sub SetCurrent()
        SetCommandHelp(ActEdt, "")
        Dim EntOpt As New PromptEntityOptions(vbCrLf & "DS> Select Hatch:")
        EntOpt.SetRejectMessage(vbCrLf & "DS> Not a Hatch")
        EntOpt.AddAllowedClass(GetType(Hatch), True)
        Dim EntRes As PromptEntityResult = ActEdt.GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim HatObj As Hatch = EntRes.ObjectId.GetObject(OpenMode.ForRead)
            Core.Application.SetSystemVariable("HPNAME", HatObj.PatternName)
            Core.Application.SetSystemVariable("HPSCALE", HatObj.PatternScale)
            Core.Application.SetSystemVariable("HPANG", HatObj.PatternAngle)
            EchoString(ActEdt, "DS> Current Hatch: " & HatObj.PatternName & ", Scale " & HatObj.PatternScale.ToString(HatInv) &
                       ", Angle " & Math.Round(HatObj.PatternAngle * 180 / Math.PI, 4).ToString(HatInv))
        End Using
    End Sub

End Module
