Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>The graphics of a block as coloured strokes, and a picture of them.</summary>
Public Module ObjectExtract

    ''' <summary>One stroke: points joined in order, in one colour.</summary>
    Public Class GraphicInfo
        Public Property Points As New List(Of Point3d)
        Public Property Color As System.Drawing.Color
    End Class

    ''' <summary>
    ''' The strokes of the block's entities: curves traced, texts in the vector font, inserts and
    ''' other entities exploded (what cannot be is left out). By-layer and by-block colours take
    ''' the layer's colour.
    ''' </summary>
    Public Function ToGraphics(ByVal BlkRec As BlockTableRecord) As List(Of GraphicInfo)
        Dim GrfCol As New List(Of GraphicInfo)
        For Each EntOid As ObjectId In BlkRec
            Dim BlkEnt As Entity = TryCast(EntOid.GetObject(OpenMode.ForRead), Entity)
            If BlkEnt IsNot Nothing Then AddGraphics(GrfCol, BlkEnt, BlkRec.Database)
        Next
        Return GrfCol
    End Function

    Private Sub AddGraphics(ByVal GrfCol As List(Of GraphicInfo), ByVal WrkEnt As Entity, ByVal Dbs As Database)
        If TypeOf WrkEnt Is AttributeDefinition OrElse TypeOf WrkEnt Is Ray OrElse TypeOf WrkEnt Is Xline Then Return
        Dim EntCol As System.Drawing.Color = EntityColor(WrkEnt, Dbs)
        If TypeOf WrkEnt Is Curve Then
            GrfCol.Add(New GraphicInfo With {.Points = Traced(CType(WrkEnt, Curve)), .Color = EntCol})
        ElseIf TypeOf WrkEnt Is MText OrElse TypeOf WrkEnt Is DBText Then
            Dim TxtObj As MText = If(TypeOf WrkEnt Is MText, CType(WrkEnt, MText), SupExtText.ToMtext(WrkEnt))
            For Each TxtPly As Polyline In TxtObj.ToPolylines
                GrfCol.Add(New GraphicInfo With {.Points = Traced(TxtPly), .Color = EntCol})
            Next
        Else
            Dim ExpLst As New List(Of Entity)
            Try
                If TypeOf WrkEnt Is BlockReference Then
                    ExpLst = SupExtBlockRef.ExplodedObjects(WrkEnt, True)
                Else
                    Dim ExpCol As New DBObjectCollection : WrkEnt.Explode(ExpCol) : ExpLst.AddRange(ExpCol.Cast(Of Entity))
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
            For Each ExpEnt As Entity In ExpLst : AddGraphics(GrfCol, ExpEnt, Dbs) : ExpEnt.Dispose() : Next
        End If
    End Sub

    ' The entity's colour as RGB; by layer and by block use the layer's.
    Private Function EntityColor(ByVal WrkEnt As Entity, ByVal Dbs As Database) As System.Drawing.Color
        Dim EntCol As Autodesk.AutoCAD.Colors.Color = WrkEnt.Color
        If EntCol.IsByLayer OrElse (EntCol.ColorMethod = Autodesk.AutoCAD.Colors.ColorMethod.ByAci AndAlso EntCol.ColorIndex = 0) Then
            Dim LayTbl As LayerTable = CType(Dbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)
            If LayTbl.Has(WrkEnt.Layer) Then EntCol = CType(LayTbl(WrkEnt.Layer).GetObject(OpenMode.ForRead), LayerTableRecord).Color
        End If
        Return EntCol.ColorValue
    End Function

    ' Points along the curve, 16 per parameter unit (so every polyline vertex is hit), at most 4096.
    Private Function Traced(ByVal WrkCrv As Curve) As List(Of Point3d)
        Dim PntLst As New List(Of Point3d)
        Try
            Dim BegPar As Double = WrkCrv.StartParam, ParLen As Double = WrkCrv.EndParam - WrkCrv.StartParam
            Dim StpCnt As Integer = CInt(Math.Max(1, Math.Min(4096, 16 * Math.Ceiling(ParLen))))
            For StpIdx As Integer = 0 To StpCnt : PntLst.Add(WrkCrv.GetPointAtParameter(BegPar + ParLen * StpIdx / StpCnt)) : Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            PntLst.Clear()
        End Try
        Return PntLst
    End Function

    ''' <summary>
    ''' The strokes drawn centred and fitted, with a 5% margin, on a bitmap of that size and
    ''' background. A stroke coloured like the background is drawn in the opposite colour.
    ''' </summary>
    Public Function ToBitmap(ByVal GrfCol As List(Of GraphicInfo), ByVal BmpWid As Integer, ByVal BmpHgt As Integer, ByVal BakCol As System.Drawing.Color) As System.Drawing.Bitmap
        Dim WrkBmp As New System.Drawing.Bitmap(Math.Max(1, BmpWid), Math.Max(1, BmpHgt))
        Dim AllPts As List(Of Point3d) = GrfCol.SelectMany(Function(g) g.Points).ToList
        Using WrkGrf As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(WrkBmp)
            WrkGrf.Clear(BakCol)
            If AllPts.Count = 0 Then Return WrkBmp
            WrkGrf.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            Dim MinX As Double = AllPts.Min(Function(p) p.X), MaxX As Double = AllPts.Max(Function(p) p.X)
            Dim MinY As Double = AllPts.Min(Function(p) p.Y), MaxY As Double = AllPts.Max(Function(p) p.Y)
            Dim Fac As Double = 0.9 * Math.Min(WrkBmp.Width / Math.Max(MaxX - MinX, 0.000000001), WrkBmp.Height / Math.Max(MaxY - MinY, 0.000000001))
            Dim CenX As Double = (MinX + MaxX) / 2, CenY As Double = (MinY + MaxY) / 2
            Dim OppCol As System.Drawing.Color = System.Drawing.Color.FromArgb(255 - BakCol.R, 255 - BakCol.G, 255 - BakCol.B)
            For Each GrfInf As GraphicInfo In GrfCol.Where(Function(g) g.Points.Count > 1)
                Using WrkPen As New System.Drawing.Pen(If(GenColor.IsSimilar(GrfInf.Color, BakCol, 32), OppCol, GrfInf.Color))
                    WrkGrf.DrawLines(WrkPen, GrfInf.Points.Select(Function(p) New System.Drawing.PointF(CSng(WrkBmp.Width / 2 + (p.X - CenX) * Fac), CSng(WrkBmp.Height / 2 - (p.Y - CenY) * Fac))).ToArray)
                End Using
            Next
        End Using
        Return WrkBmp
    End Function

End Module
