Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' The legacy "X" entity functions and their plain point structures. A Long id is the entity's
''' handle value in the active drawing; each function runs in its own transaction. New entities
''' go to model space for "Model" and to the current space for any other space name.
''' </summary>
Public Module EntitySupport

    ''' <summary>A plain 3D point. A structure, so assigning it copies it.</summary>
    Public Structure PointX
        Public X As Double
        Public Y As Double
        Public Z As Double

        Public Sub New(ByVal PntX As Double, ByVal PntY As Double, ByVal PntZ As Double)
            X = PntX : Y = PntY : Z = PntZ
        End Sub
    End Structure

    Public Structure VertexX
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure

    Private XdaBak As ResultBuffer                  ' xdata held by ObjXdataBackupX

#Region "Ids, spaces and properties"
    ''' <summary>
    ''' The ObjectId of a mixed id in the active drawing: text is a hexadecimal handle (blanks
    ''' and line breaks around it ignored), a number the handle value itself. An unknown or
    ''' unreadable id gives ObjectId.Null.
    ''' </summary>
    Public Function ObjMix2Oid(ByVal MixIdn As Object) As ObjectId
        Dim HndVal As Long
        If TypeOf MixIdn Is String Then
            If Not Long.TryParse(CStr(MixIdn).Trim, Globalization.NumberStyles.AllowHexSpecifier, Globalization.CultureInfo.InvariantCulture, HndVal) Then Return ObjectId.Null
        Else
            HndVal = CLng(MixIdn)
        End If
        If HndVal <= 0 Then Return ObjectId.Null
        Try
            Return ActDwg.GetObjectId(False, New Handle(HndVal), 0)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Return ObjectId.Null
        End Try
    End Function

    ' The entity with a legacy id opened in Trn; Nothing when the id is unknown, erased or no entity.
    Friend Function EsxOpen(ByVal Trn As Transaction, ByVal ObjHnd As Long, Optional ByVal OpnMod As OpenMode = OpenMode.ForRead) As Entity
        Dim Oid As ObjectId = ObjMix2Oid(ObjHnd)
        If Oid.IsNull OrElse Oid.IsErased Then Return Nothing
        Return TryCast(Trn.GetObject(Oid, OpnMod), Entity)
    End Function

    ' Appends a new entity to the named space and returns its legacy id.
    Friend Function EsxAppend(ByVal Trn As Transaction, ByVal SpcNam As String, ByVal NewEnt As Entity) As Long
        Dim Dbs As Database = ActDwg
        Dim SpcOid As ObjectId = If(UCase(SpcNam) = "MODEL", SymbolUtilityServices.GetBlockModelSpaceId(Dbs), Dbs.CurrentSpaceId)
        DirectCast(Trn.GetObject(SpcOid, OpenMode.ForWrite), BlockTableRecord).AppendEntity(NewEnt)
        Trn.AddNewlyCreatedDBObject(NewEnt, True)
        Return NewEnt.Handle.Value
    End Function

    ' Applies a layer and linetype that exist in the drawing and a color index from 1 to 256;
    ' anything else leaves the entity's own value.
    Friend Sub EsxProps(ByVal Trn As Transaction, ByVal Ent As Entity, ByVal LayNam As String, ByVal ColIdx As Integer, ByVal LtpNam As String)
        If Not String.IsNullOrEmpty(LayNam) AndAlso DirectCast(Trn.GetObject(Ent.Database.LayerTableId, OpenMode.ForRead), LayerTable).Has(LayNam) Then Ent.Layer = LayNam
        If ColIdx > 0 AndAlso ColIdx <= 256 Then Ent.ColorIndex = ColIdx
        If Not String.IsNullOrEmpty(LtpNam) AndAlso DirectCast(Trn.GetObject(Ent.Database.LinetypeTableId, OpenMode.ForRead), LinetypeTable).Has(LtpNam) Then Ent.Linetype = LtpNam
    End Sub

    ' The names of the applications holding xdata on the entity.
    Private Function EsxApps(ByVal Ent As Entity) As List(Of String)
        If Ent.XData Is Nothing Then Return New List(Of String)
        Return Ent.XData.AsArray.Where(Function(XdaItm) XdaItm.TypeCode = 1001).Select(Function(XdaItm) CStr(XdaItm.Value)).ToList
    End Function

    Private Function ArrAt(ByVal DblArr() As Double, ByVal Idx As Integer) As Double
        Return If(DblArr IsNot Nothing AndAlso Idx < DblArr.Length, DblArr(Idx), 0)
    End Function
#End Region

#Region "Entities"
    ''' <summary>The entity's class name ("Line", "Polyline", "Polyline2d", ...), "" when unknown.</summary>
    Public Function ObjTypeX(ByVal ObjHnd As Long) As String
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Ent As Entity = EsxOpen(Trn, ObjHnd)
            Return If(Ent Is Nothing, "", Ent.GetType.Name)
        End Using
    End Function

    Public Sub ObjDeleteX(ByVal ObjHnd As Long)
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Ent As Entity = EsxOpen(Trn, ObjHnd, OpenMode.ForWrite)
            If Ent IsNot Nothing Then Ent.Erase()
            Trn.Commit()
        End Using
    End Sub

    Public Sub ObjHighlightX(ByVal ObjHnd As Long, ByVal HigOnn As Boolean)
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Ent As Entity = EsxOpen(Trn, ObjHnd)
            If Ent Is Nothing Then Return
            If HigOnn Then Ent.Highlight() Else Ent.Unhighlight()
            Trn.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Length of a curve: along the curve when Use3d, otherwise of its plan projection. Not a
    ''' curve gives 0.
    ''' </summary>
    Public Function ObjLengthX(ByVal ObjHnd As Long, ByVal Use3d As Boolean) As Double
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Crv As Curve = TryCast(EsxOpen(Trn, ObjHnd), Curve)
            If Crv Is Nothing Then Return 0
            If Use3d Then Return Crv.GetDistanceAtParameter(Crv.EndParam)
            Using FltCrv As Curve = Crv.GetProjectedCurve(New Plane(Point3d.Origin, Vector3d.ZAxis), Vector3d.ZAxis)
                Return FltCrv.GetDistanceAtParameter(FltCrv.EndParam)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The points at the given distances along a curve; distances past the end give the end.
    ''' </summary>
    Public Function ObjPointsAtDistX(ByVal ObjHnd As Long, ByVal DstLst As List(Of Double)) As List(Of PointX)
        Dim PntLst As New List(Of PointX)
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Crv As Curve = TryCast(EsxOpen(Trn, ObjHnd), Curve)
            If Crv Is Nothing Then Return PntLst
            Dim CrvLen As Double = Crv.GetDistanceAtParameter(Crv.EndParam)
            For Each CrvDst As Double In DstLst
                PntLst.Add(P3D2XYZ(Crv.GetPointAtDist(Math.Min(Math.Max(CrvDst, 0), CrvLen))))
            Next
        End Using
        Return PntLst
    End Function

    ''' <summary>Selection filter value (DXF names) of the linear objects PolyGetX reads.</summary>
    Public Function ObjPointsLinear() As String
        Return "ARC,LINE,LWPOLYLINE,POLYLINE"
    End Function

    Public Sub PointAddX(ByVal SpcNam As String, ByVal PntDat As DsPointX)
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim NewPnt As New DBPoint(XYZ2P3D(PntDat.NodPnt))
            NewPnt.SetDatabaseDefaults(ActDwg)
            EsxAppend(Trn, SpcNam, NewPnt)
            EsxProps(Trn, NewPnt, PntDat.Layer, PntDat.Color, Nothing)
            Trn.Commit()
        End Using
    End Sub

    Public Sub LineGetX(ByVal ObjHnd As Long, ByRef LinDat As DsLineX)
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim EntLin As Line = TryCast(EsxOpen(Trn, ObjHnd), Line)
            If EntLin Is Nothing Then Return
            LinDat.Handle = ObjHnd
            LinDat.BegPnt = P3D2XYZ(EntLin.StartPoint)
            LinDat.EndPnt = P3D2XYZ(EntLin.EndPoint)
            LinDat.Layer = EntLin.Layer
            LinDat.Color = EntLin.ColorIndex
            LinDat.Linetype = EntLin.Linetype
            LinDat.Lineweight = CSng(EntLin.LineWeight)
            LinDat.XdaLst = EsxApps(EntLin)
        End Using
    End Sub
#End Region

#Region "Polylines"
    ''' <summary>
    ''' Fills PlnDat from a lightweight, 2D or 3D polyline, or from a line or an arc as a
    ''' two-vertex polyline. Every array holds one entry per vertex. False when the id is none
    ''' of these.
    ''' </summary>
    Public Function PolyGetX(ByVal ObjHnd As Long, ByRef PlnDat As DsPolylineX) As Boolean
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Ent As Entity = EsxOpen(Trn, ObjHnd)
            If Not (TypeOf Ent Is Polyline OrElse TypeOf Ent Is Polyline2d OrElse TypeOf Ent Is Polyline3d OrElse TypeOf Ent Is Line OrElse TypeOf Ent Is Arc) Then Return False
            Dim VtxLst As List(Of Vertex3d) = GenFigures.GetData(Ent)
            Dim VtxCnt As Integer = VtxLst.Count
            Dim PlnNew As New DsPolylineX With {.Handle = ObjHnd, .Closed = DirectCast(Ent, Curve).Closed, .Type = PlineType.PolyLw,
                .Layer = Ent.Layer, .Color = Ent.ColorIndex, .Linetype = Ent.Linetype, .XdaLst = EsxApps(Ent),
                .VtxPts = New PointX(VtxCnt - 1) {}, .HorBul = New Double(VtxCnt - 1) {}, .VerBul = New Double(VtxCnt - 1) {},
                .WidBeg = New Double(VtxCnt - 1) {}, .WidEnd = New Double(VtxCnt - 1) {}}
            For Idx As Integer = 0 To VtxCnt - 1
                PlnNew.VtxPts(Idx) = P3D2XYZ(VtxLst(Idx).Point)
                PlnNew.HorBul(Idx) = VtxLst(Idx).Bulge
            Next
            If TypeOf Ent Is Polyline Then
                Dim EntPln As Polyline = DirectCast(Ent, Polyline)
                For Idx As Integer = 0 To VtxCnt - 1
                    PlnNew.WidBeg(Idx) = EntPln.GetStartWidthAt(Idx)
                    PlnNew.WidEnd(Idx) = EntPln.GetEndWidthAt(Idx)
                Next
                PlnNew.LtypeGen = EntPln.Plinegen
                PlnNew.Thickness = EntPln.Thickness
                PlnNew.Width = EntPln.ConstantWidth
            ElseIf TypeOf Ent Is Polyline2d Then
                PlnNew.Thickness = DirectCast(Ent, Polyline2d).Thickness
                PlnNew.Type = If(DirectCast(Ent, Polyline2d).PolyType = Poly2dType.SimplePoly, PlineType.Poly2d, PlineType.PolyFt)
            ElseIf TypeOf Ent Is Polyline3d Then
                PlnNew.Type = PlineType.Poly3d
            End If
            PlnDat = PlnNew
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Writes PlnDat over the polyline with this id: vertices (added or removed to match),
    ''' bulges, widths, closure and properties. False when the id is no polyline or the write fails.
    ''' </summary>
    Public Function PolyUpdateX(ByVal ObjHnd As Long, ByVal PlnDat As DsPolylineX) As Boolean
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Ent As Entity = EsxOpen(Trn, ObjHnd, OpenMode.ForWrite)
            If Not (TypeOf Ent Is Polyline OrElse TypeOf Ent Is Polyline2d OrElse TypeOf Ent Is Polyline3d) Then Return False
            Try
                EsxPolyPut(Trn, DirectCast(Ent, Curve), PlnDat)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Return False
            End Try
            Trn.Commit()
        End Using
        Return True
    End Function

    ' Puts the vertices, widths, closure and properties of PlnDat on a polyline open for write.
    Friend Sub EsxPolyPut(ByVal Trn As Transaction, ByVal Pln As Curve, ByVal PlnDat As DsPolylineX)
        Dim VtxLst As New List(Of Vertex3d)
        For Idx As Integer = 0 To PlnDat.VtxPts.Length - 1
            VtxLst.Add(New Vertex3d(XYZ2P3D(PlnDat.VtxPts(Idx)), ArrAt(PlnDat.HorBul, Idx)))
        Next
        GenFigures.SetData(Pln, VtxLst)
        Pln.Closed = PlnDat.Closed
        If TypeOf Pln Is Polyline Then
            Dim EntPln As Polyline = DirectCast(Pln, Polyline)
            For Idx As Integer = 0 To EntPln.NumberOfVertices - 1
                EntPln.SetStartWidthAt(Idx, ArrAt(PlnDat.WidBeg, Idx))
                EntPln.SetEndWidthAt(Idx, ArrAt(PlnDat.WidEnd, Idx))
            Next
            If PlnDat.Width <> 0 Then EntPln.ConstantWidth = PlnDat.Width
            EntPln.Plinegen = PlnDat.LtypeGen
            EntPln.Thickness = PlnDat.Thickness
        ElseIf TypeOf Pln Is Polyline2d Then
            DirectCast(Pln, Polyline2d).Thickness = PlnDat.Thickness
        End If
        EsxProps(Trn, Pln, PlnDat.Layer, PlnDat.Color, PlnDat.Linetype)
    End Sub
#End Region

#Region "Mtext"
    Public Sub MtextGetX(ByVal ObjHnd As Long, ByRef MtxDat As DsMtextX)
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim EntMtx As MText = TryCast(EsxOpen(Trn, ObjHnd), MText)
            If EntMtx Is Nothing Then Return
            MtxDat.Handle = ObjHnd
            MtxDat.InsPnt = P3D2XYZ(EntMtx.Location)
            MtxDat.Attach = CShort(EntMtx.Attachment)
            MtxDat.Text = EntMtx.Contents
            MtxDat.Layer = EntMtx.Layer
            MtxDat.Color = EntMtx.ColorIndex
            MtxDat.Height = EntMtx.TextHeight
            MtxDat.Width = EntMtx.Width
            MtxDat.Rotation = EntMtx.Rotation
            If Not EntMtx.TextStyleId.IsNull Then MtxDat.Style = DirectCast(Trn.GetObject(EntMtx.TextStyleId, OpenMode.ForRead), TextStyleTableRecord).Name
            MtxDat.Strikethru = EntMtx.Contents.Contains("\K")
            MtxDat.BoxHgt = EntMtx.ActualHeight
            MtxDat.BoxWid = EntMtx.ActualWidth
            MtxDat.NumLin = CShort(Split(Replace(EntMtx.Text, vbCr, ""), vbLf).Length)
            MtxDat.XdaLst = EsxApps(EntMtx)
        End Using
    End Sub

    ''' <summary>Adds an MText from MtxDat (contents are Prefix and Text) and returns its id.</summary>
    Public Function MtextAddX(ByVal SpcNam As String, ByVal MtxDat As DsMtextX) As Long
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim NewMtx As New MText
            NewMtx.SetDatabaseDefaults(ActDwg)
            Dim NewHnd As Long = EsxAppend(Trn, SpcNam, NewMtx)
            EsxMtextPut(Trn, NewMtx, MtxDat, False)
            Trn.Commit()
            Return NewHnd
        End Using
    End Function

    ''' <summary>Writes MtxDat over the MText; with TxtOnl only its contents.</summary>
    Public Sub MtextUpdateX(ByVal ObjHnd As Long, ByVal MtxDat As DsMtextX, ByVal TxtOnl As Boolean)
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim EntMtx As MText = TryCast(EsxOpen(Trn, ObjHnd, OpenMode.ForWrite), MText)
            If EntMtx Is Nothing Then Return
            EsxMtextPut(Trn, EntMtx, MtxDat, TxtOnl)
            Trn.Commit()
        End Using
    End Sub

    ' A zero height, an attachment outside 1 to 9 or an unknown style keeps the MText's own value.
    Private Sub EsxMtextPut(ByVal Trn As Transaction, ByVal EntMtx As MText, ByVal MtxDat As DsMtextX, ByVal TxtOnl As Boolean)
        EntMtx.Contents = MtxDat.Prefix & MtxDat.Text
        If TxtOnl Then Return
        EntMtx.Location = XYZ2P3D(MtxDat.InsPnt)
        If MtxDat.Height > 0 Then EntMtx.TextHeight = MtxDat.Height
        EntMtx.Width = MtxDat.Width
        EntMtx.Rotation = MtxDat.Rotation
        If MtxDat.Attach >= 1 AndAlso MtxDat.Attach <= 9 Then EntMtx.Attachment = CType(MtxDat.Attach, AttachmentPoint)
        Dim StyTbl As TextStyleTable = DirectCast(Trn.GetObject(EntMtx.Database.TextStyleTableId, OpenMode.ForRead), TextStyleTable)
        If Not String.IsNullOrEmpty(MtxDat.Style) AndAlso StyTbl.Has(MtxDat.Style) Then EntMtx.TextStyleId = StyTbl(MtxDat.Style)
        EsxProps(Trn, EntMtx, MtxDat.Layer, MtxDat.Color, Nothing)
    End Sub
#End Region

#Region "Xdata"
    ''' <summary>
    ''' The entity's xdata of one application, its 1001 name entry first. False when it has none.
    ''' </summary>
    Public Function ObjXdataGetX(ByVal ObjHnd As Long, ByVal AppNam As String, ByRef XdaTyp() As Short, ByRef XdaVal() As Object) As Boolean
        Dim XdaLst As New List(Of TypedValue)
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Ent As Entity = EsxOpen(Trn, ObjHnd)
            If Ent Is Nothing OrElse Ent.XData Is Nothing Then Return False
            Dim InsApp As Boolean = False
            For Each XdaItm As TypedValue In Ent.XData.AsArray
                If XdaItm.TypeCode = 1001 Then InsApp = String.Equals(CStr(XdaItm.Value), AppNam, StringComparison.OrdinalIgnoreCase)
                If InsApp Then XdaLst.Add(XdaItm)
            Next
        End Using
        If XdaLst.Count = 0 Then Return False
        XdaTyp = XdaLst.Select(Function(XdaItm) XdaItm.TypeCode).ToArray
        XdaVal = XdaLst.Select(Function(XdaItm) XdaItm.Value).ToArray
        Return True
    End Function

    ''' <summary>
    ''' Replaces the application's xdata with the given pairs, registering the application first.
    ''' The 1001 name entry is added when the pairs do not start with it.
    ''' </summary>
    Public Sub ObjXdataAddX(ByVal ObjHnd As Long, ByVal AppNam As String, ByVal XdaTyp() As Short, ByVal XdaVal() As Object)
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Ent As Entity = EsxOpen(Trn, ObjHnd, OpenMode.ForWrite)
            If Ent Is Nothing Then Return
            Dim AppTbl As RegAppTable = DirectCast(Trn.GetObject(Ent.Database.RegAppTableId, OpenMode.ForRead), RegAppTable)
            If Not AppTbl.Has(AppNam) Then
                AppTbl.UpgradeOpen()
                Dim AppRec As New RegAppTableRecord With {.Name = AppNam}
                AppTbl.Add(AppRec)
                Trn.AddNewlyCreatedDBObject(AppRec, True)
            End If
            Dim XdaBuf As New ResultBuffer
            If XdaTyp.Length = 0 OrElse XdaTyp(0) <> 1001 Then XdaBuf.Add(New TypedValue(1001, AppNam))
            For Idx As Integer = 0 To XdaTyp.Length - 1
                XdaBuf.Add(New TypedValue(XdaTyp(Idx), XdaVal(Idx)))
            Next
            Ent.XData = XdaBuf
            Trn.Commit()
        End Using
    End Sub

    Public Sub ObjXdataRemoveX(ByVal ObjHnd As Long, ByVal AppNam As String)
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Ent As Entity = EsxOpen(Trn, ObjHnd, OpenMode.ForWrite)
            If Ent Is Nothing Then Return
            ' An application name with no data after it removes that application's xdata.
            Ent.XData = New ResultBuffer(New TypedValue(1001, AppNam))
            Trn.Commit()
        End Using
    End Sub

    ''' <summary>Keeps all xdata of the entity for the next ObjXdataRestoreX.</summary>
    Public Sub ObjXdataBackupX(ByVal ObjHnd As Long)
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Ent As Entity = EsxOpen(Trn, ObjHnd)
            XdaBak = If(Ent Is Nothing, Nothing, Ent.XData)
        End Using
    End Sub

    ''' <summary>Puts the xdata kept by ObjXdataBackupX on the entity, once.</summary>
    Public Sub ObjXdataRestoreX(ByVal ObjHnd As Long)
        If XdaBak Is Nothing Then Return
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            Dim Ent As Entity = EsxOpen(Trn, ObjHnd, OpenMode.ForWrite)
            If Ent IsNot Nothing Then Ent.XData = XdaBak
            Trn.Commit()
        End Using
        XdaBak = Nothing
    End Sub
#End Region

End Module
