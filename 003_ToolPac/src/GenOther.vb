Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Module GenOther

    ''' <summary>
    ''' The points of an entity. A point, insert, text, mtext or circle gives its one node; a
    ''' line, arc, polyline or spline gives its vertices, a closed one repeating the first at the
    ''' end so consecutive points cover every segment. A positive StpLen instead samples a curve
    ''' every StpLen along its length, both ends included. Dbs is the drawing that holds Oid.
    ''' </summary>
    Public Function ObjPointsGetX(ByVal Dbs As Database, ByVal Trn As Transaction, ByVal Oid As ObjectId, ByVal StpLen As Double) As Point3dCollection
        Dim PntCol As New Point3dCollection
        Dim Ent As Entity = TryCast(Trn.GetObject(Oid, OpenMode.ForRead), Entity)
        Select Case True
            Case TypeOf Ent Is DBPoint : PntCol.Add(DirectCast(Ent, DBPoint).Position)
            Case TypeOf Ent Is BlockReference : PntCol.Add(DirectCast(Ent, BlockReference).Position)
            Case TypeOf Ent Is DBText : PntCol.Add(DirectCast(Ent, DBText).Position)
            Case TypeOf Ent Is MText : PntCol.Add(DirectCast(Ent, MText).Location)
            Case TypeOf Ent Is Circle : PntCol.Add(DirectCast(Ent, Circle).Center)
            Case StpLen > 0 AndAlso TypeOf Ent Is Curve
                Dim Crv As Curve = DirectCast(Ent, Curve)
                Dim CrvLen As Double = Crv.GetDistanceAtParameter(Crv.EndParam)
                For StpIdx As Integer = 0 To CInt(Math.Ceiling(CrvLen / StpLen))
                    PntCol.Add(Crv.GetPointAtDist(Math.Min(StpIdx * StpLen, CrvLen)))
                Next
            Case Ent IsNot Nothing
                For Each Vtx As Vertex3d In GenFigures.GetData(Ent)
                    PntCol.Add(Vtx.Point)
                Next
                If PntCol.Count > 1 AndAlso TypeOf Ent Is Curve AndAlso DirectCast(Ent, Curve).Closed Then PntCol.Add(PntCol(0))
        End Select
        Return PntCol
    End Function

    ''' <summary>The points of the entity with this legacy id, as in the overload above.</summary>
    Public Function ObjPointsGetX(ByVal ObjHnd As Long, ByVal StpLen As Double) As List(Of PointX)
        Dim PntLst As New List(Of PointX)
        Dim Oid As ObjectId = ObjMix2Oid(ObjHnd)
        If Oid.IsNull Then Return PntLst
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            For Each ObjPnt As Point3d In ObjPointsGetX(ActDwg, Trn, Oid, StpLen)
                PntLst.Add(P3D2XYZ(ObjPnt))
            Next
        End Using
        Return PntLst
    End Function

    ''' <summary>Selection filter value (DXF names) of the nodal objects ObjPointsGetX reads.</summary>
    Public Function ObjPointsNodal() As String
        Return "CIRCLE,INSERT,MTEXT,POINT,TEXT"
    End Function

    ''' <summary>
    ''' Adds a polyline from PlnDat and returns its legacy id. Type 3, or vertices at different
    ''' elevations, give a 3D polyline; type 1 or 2 a 2D polyline; otherwise a lightweight one.
    ''' </summary>
    Public Function PolyAddX(ByVal SpcNam As String, ByVal PlnDat As DsPolylineX) As Long
        Dim VtxPts() As PointX = If(PlnDat.VtxPts, New PointX() {})
        Dim NewPln As Curve
        If PlnDat.Type = PlineType.Poly3d OrElse VtxPts.Any(Function(VtxPnt) VtxPnt.Z <> VtxPts(0).Z) Then
            NewPln = New Polyline3d(Poly3dType.SimplePoly, New Point3dCollection, False)
        ElseIf PlnDat.Type = PlineType.PolyFt OrElse PlnDat.Type = PlineType.Poly2d Then
            NewPln = New Polyline2d
        Else
            NewPln = New Polyline
        End If
        Using Trn As Transaction = ActDwg.TransactionManager.StartTransaction
            NewPln.SetDatabaseDefaults(ActDwg)
            Dim NewHnd As Long = EsxAppend(Trn, SpcNam, NewPln)
            EsxPolyPut(Trn, NewPln, PlnDat)
            Trn.Commit()
            Return NewHnd
        End Using
    End Function

End Module
