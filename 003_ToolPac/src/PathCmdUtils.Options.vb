Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Path options: a path broken at a point or at its vertices, closed by its flag or by a repeated
''' end vertex, converted to another polyline type, started at another vertex, its vertices listed.
''' </summary>
Partial Public Module PathCmdUtils

    Private ReadOnly PthInv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ''' <summary>The answer to a keyword prompt whose default is remembered under RegSec; Nothing when cancelled.</summary>
    Private Function PthOption(ByVal PmtStr As String, ByVal RegSec As String, ByVal KeyLst As String()) As String
        Dim KwdOpt As New PromptKeywordOptions(vbCrLf & PmtStr)
        For Each KeyNam As String In KeyLst : KwdOpt.Keywords.Add(KeyNam) : Next
        KwdOpt.Keywords.Default = GenRegistry.RegGetValue("ToolPac", RegSec, "PthOpt", KeyLst(0))
        Dim KwdRes As PromptResult = ActEdt.GetKeywords(KwdOpt)
        If KwdRes.Status <> PromptStatus.OK Then Return Nothing
        GenRegistry.RegPutValue("ToolPac", RegSec, "PthOpt", KwdRes.StringResult)
        Return KwdRes.StringResult
    End Function

    ''' <summary>A curve (a polyline only when PlnOnl) the user picks, with the point picked on it.</summary>
    Private Function PthCurve(ByVal PmtStr As String, Optional ByVal PlnOnl As Boolean = False) As PromptEntityResult
        Dim EntOpt As New PromptEntityOptions(vbCrLf & PmtStr)
        EntOpt.SetRejectMessage(vbCrLf & "DS> Select Only " & If(PlnOnl, "Polylines", "Paths") & " !!!")
        For Each EntTyp As Type In If(PlnOnl, {GetType(Polyline), GetType(Polyline2d), GetType(Polyline3d)}, {GetType(Curve)})
            EntOpt.AddAllowedClass(EntTyp, PlnOnl)
        Next
        Return ActEdt.GetEntity(EntOpt)
    End Function

    ''' <summary>Breaks a path at a picked point, or at each of its vertices between the ends, into separate paths.</summary>
    Public Sub Break()
        SetCommandHelp(ActEdt, "")
        Dim BrkOpt As String = PthOption("DS> Break At:", "PthBrkOpt", {"Point", "Vertices"})
        If BrkOpt Is Nothing Then Exit Sub
        Dim EntRes As PromptEntityResult = PthCurve("DS> Select Path:")
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim BrkPts As New List(Of Point3d)
        If BrkOpt = "Point" Then
            Dim PntRes As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbCrLf & "DS> Break Point:"))
            If PntRes.Status <> PromptStatus.OK Then Exit Sub
            BrkPts.Add(PntRes.Value)
        End If
        Dim PceCnt As Integer
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CrvObj As Curve = EntRes.ObjectId.GetObject(OpenMode.ForRead)
            If BrkOpt = "Point" Then
                BrkPts(0) = CrvObj.GetClosestPointTo(BrkPts(0), False)
            Else
                BrkPts = CrvObj.Points
                If Not CrvObj.Closed Then BrkPts = BrkPts.Skip(1).Take(BrkPts.Count - 2).ToList
            End If
            PceCnt = CrvObj.Break(BrkPts, True).Count
            Trn.Commit()
        End Using
        EchoString(ActEdt, If(PceCnt = 0, "DS> Path Not Broken", "DS> Path Broken into " & PceCnt & " Piece(s)"))
    End Sub

    ''' <summary>
    ''' Closes the selected polylines by their closed flag (a repeated end vertex is dropped), or
    ''' by a repeated end vertex on an open polyline (Vertex).
    ''' </summary>
    Public Sub Close()
        SetCommandHelp(ActEdt, "")
        Dim ClsOpt As String = PthOption("DS> Close By:", "PthClsOpt", {"Flag", "Vertex"})
        If ClsOpt Is Nothing Then Exit Sub
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "LWPOLYLINE,POLYLINE")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim ClsCnt As Integer = 0
        For Each PlnOid As ObjectId In SelRes.Value.GetObjectIds
            Dim PlnDat As DsPolylineX = Nothing
            ' Meshes pass the POLYLINE filter too; they are no paths.
            If Not PolyGetX(PlnOid.Handle.Value, PlnDat) Then Continue For
            PolylineCloseX(PlnDat, False)
            PlnDat.Closed = True
            If ClsOpt = "Vertex" Then PolylineCloseX(PlnDat, True)
            If PolyUpdateX(PlnOid.Handle.Value, PlnDat) Then ClsCnt += 1
        Next
        EchoString(ActEdt, "DS> " & ClsCnt & " Path(s) Closed by " & ClsOpt)
    End Sub

    ''' <summary>
    ''' Redraws the selected polylines as lightweight, heavy (2D) or 3D polylines with the same
    ''' vertices and properties; 2D types take the elevation of the first vertex.
    ''' </summary>
    Public Sub ConvertType()
        SetCommandHelp(ActEdt, "")
        Dim TypOpt As String = PthOption("DS> Convert To:", "PthCnvTyp", {"Lightweight", "Heavy", "3d"})
        If TypOpt Is Nothing Then Exit Sub
        Dim NewTyp As PlineType = If(TypOpt = "Lightweight", PlineType.PolyLw, If(TypOpt = "Heavy", PlineType.Poly2d, PlineType.Poly3d))
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "LWPOLYLINE,POLYLINE")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim CnvCnt As Integer = 0
        For Each PlnOid As ObjectId In SelRes.Value.GetObjectIds
            Dim PlnDat As DsPolylineX = Nothing
            ' Meshes pass the POLYLINE filter too; they are no paths.
            If Not PolyGetX(PlnOid.Handle.Value, PlnDat) Then Continue For
            If PlnDat.Type = NewTyp Then Continue For
            PlnDat.Type = NewTyp
            If NewTyp <> PlineType.Poly3d Then
                For VtxIdx As Integer = 1 To PlnDat.VtxPts.Length - 1 : PlnDat.VtxPts(VtxIdx).Z = PlnDat.VtxPts(0).Z : Next
            End If
            PolyAddX("Current", PlnDat)
            ObjDeleteX(PlnOid.Handle.Value)
            CnvCnt += 1
        Next
        EchoString(ActEdt, "DS> " & CnvCnt & " Path(s) Converted to " & TypOpt)
    End Sub

    ''' <summary>Makes the vertex of a closed polyline nearest a picked point its first vertex.</summary>
    Public Sub Origin()
        SetCommandHelp(ActEdt, "")
        Dim EntRes As PromptEntityResult = PthCurve("DS> Select Closed Path:", True)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PlnObj As New DsPolylineClass(EntRes.ObjectId.Handle.Value)
        If Not PlnObj.ClosedX Then EchoString(ActEdt, "DS> Path Is Not Closed") : Exit Sub
        Dim PntRes As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbCrLf & "DS> New Origin:"))
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        PlnObj.OriginX = New PointX(PntRes.Value.X, PntRes.Value.Y, PntRes.Value.Z)
        PlnObj.UpdateDrawingX()
        EchoString(ActEdt, "DS> Origin Set at " & PlnObj.OriginX.X.ToString("F" & Decimals(ActEdt), PthInv) & "," & PlnObj.OriginX.Y.ToString("F" & Decimals(ActEdt), PthInv))
    End Sub

    ''' <summary>Lists a path's vertices (number, X, Y, Z, bulge, station) on the command line or in a CSV file.</summary>
    Public Sub Output()
        SetCommandHelp(ActEdt, "")
        Dim EntRes As PromptEntityResult = PthCurve("DS> Select Path:")
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim OutOpt As String = PthOption("DS> Output To:", "PthDatOut", {"Screen", "File"})
        If OutOpt Is Nothing Then Exit Sub
        Dim DecFmt As String = "F" & Decimals(ActEdt)
        Dim RowLst As New List(Of String) From {"No,X,Y,Z,Bulge,Station"}
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CrvObj As Curve = EntRes.ObjectId.GetObject(OpenMode.ForRead)
            Dim VtxLst As List(Of Vertex3d) = GenFigures.GetData(CrvObj)
            For VtxIdx As Integer = 0 To VtxLst.Count - 1
                Dim VtxPnt As Point3d = VtxLst(VtxIdx).Point
                ' A path may end where it starts: its first vertex is station 0, its last the whole length.
                Dim StaVal As Double = If(VtxIdx = 0, 0, If(VtxIdx = VtxLst.Count - 1 AndAlso Not CrvObj.Closed, CrvObj.GetDistanceAtParameter(CrvObj.EndParam), CrvObj.GetDistAtPoint(VtxPnt)))
                RowLst.Add(String.Join(",", {(VtxIdx + 1).ToString, VtxPnt.X.ToString(DecFmt, PthInv), VtxPnt.Y.ToString(DecFmt, PthInv), VtxPnt.Z.ToString(DecFmt, PthInv),
                    VtxLst(VtxIdx).Bulge.ToString("0.########", PthInv), StaVal.ToString(DecFmt, PthInv)}))
            Next
        End Using
        If OutOpt = "Screen" Then
            For Each RowStr As String In RowLst : EchoString(ActEdt, RowStr) : Next
            Exit Sub
        End If
        Dim FilOpt As New PromptStringOptions(vbCrLf & "DS> Output File:") With {.AllowSpaces = True}
        FilOpt.DefaultValue = Path.Combine(Prefix(ActEdt), "PathData.csv")
        Dim FilRes As PromptResult = ActEdt.GetString(FilOpt)
        If FilRes.Status <> PromptStatus.OK Then Exit Sub
        File.WriteAllLines(FilRes.StringResult, RowLst)
        EchoString(ActEdt, "DS> " & RowLst.Count - 1 & " Vertices Written to " & FilRes.StringResult)
    End Sub

End Module
