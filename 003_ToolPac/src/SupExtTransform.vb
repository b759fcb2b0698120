Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>The points that place an object, read and written back.</summary>
Public Module SupExtTransform

    ''' <summary>
    ''' The object's vertices (line, polyline, spline) or else its one placing point: the center
    ''' of an arc, circle or ellipse, the position of a point, insert or text. Empty for others.
    ''' </summary>
    Public Function GetPoints(ByVal ObjOid As ObjectId) As List(Of Point3d)
        Dim EntObj As Entity = DirectCast(ObjOid.GetObject(OpenMode.ForRead), Entity)
        Dim PntLst As List(Of Point3d) = Vertex3dList.Points(Vertices(EntObj))
        If PntLst.Count > 0 Then Return PntLst
        Select Case True
            Case TypeOf EntObj Is Arc : PntLst.Add(DirectCast(EntObj, Arc).Center)
            Case TypeOf EntObj Is Circle : PntLst.Add(DirectCast(EntObj, Circle).Center)
            Case TypeOf EntObj Is Ellipse : PntLst.Add(DirectCast(EntObj, Ellipse).Center)
            Case TypeOf EntObj Is DBPoint : PntLst.Add(DirectCast(EntObj, DBPoint).Position)
            Case TypeOf EntObj Is BlockReference : PntLst.Add(DirectCast(EntObj, BlockReference).Position)
            Case TypeOf EntObj Is DBText : PntLst.Add(DirectCast(EntObj, DBText).Position)
            Case TypeOf EntObj Is MText : PntLst.Add(DirectCast(EntObj, MText).Location)
        End Select
        Return PntLst
    End Function

    ''' <summary>
    ''' Moves the points GetPoints gives toward NewPts, MovFac of the way (1 reaches them): the
    ''' vertices one by one, or the whole object with its placing point.
    ''' </summary>
    Public Sub SetPoints(ByVal ObjOid As ObjectId, ByVal NewPts As List(Of Point3d), ByVal MovFac As Double)
        Dim OldPts As List(Of Point3d) = GetPoints(ObjOid)
        Dim EntObj As Entity = DirectCast(ObjOid.GetObject(OpenMode.ForWrite), Entity)
        Dim VtxLst As List(Of Vertex3d) = Vertices(EntObj)
        For PntIdx As Integer = 0 To Math.Min(OldPts.Count, NewPts.Count) - 1
            Dim MovVec As Vector3d = OldPts(PntIdx).GetVectorTo(NewPts(PntIdx)) * MovFac
            If VtxLst.Count = 0 Then EntObj.TransformBy(Matrix3d.Displacement(MovVec)) : Exit Sub
            VtxLst(PntIdx).Point = OldPts(PntIdx) + MovVec
        Next
        GenFigures.SetData(EntObj, VtxLst)
    End Sub

    ' The vertices of a figure other than an arc (whose ends do not place it alone).
    Private Function Vertices(ByVal EntObj As Entity) As List(Of Vertex3d)
        Return If(TypeOf EntObj Is Arc, New List(Of Vertex3d), GenFigures.GetData(EntObj))
    End Function

End Module
