' The CAD host stand-in: other entities and objects (images, solids, meshes, regions, tables, layouts, groups...) and the shared enums.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' AutoCAD's DistanceUnitFormat also has Scientific (1) and Engineering (3). This enum has only
    ''' the decimal, architectural and fractional members, so code that casts the other two LUNITS
    ''' values gets an unnamed enum value here.
    ''' </summary>
    Public Enum DistanceUnitFormat
        [Decimal] = 2
        Architectural = 4
        Fractional = 5
    End Enum

    ''' <summary>
    ''' AutoCAD's LineWeight also has ByLayer (-1), ByBlock (-2) and ByLineWeightDefault (-3). This
    ''' enum lists only the explicit weights, so those negative values have no named member here.
    ''' </summary>
    Public Enum LineWeight
        LineWeight000 = 0
        LineWeight005 = 5
        LineWeight009 = 9
        LineWeight013 = 13
        LineWeight015 = 15
        LineWeight018 = 18
        LineWeight020 = 20
        LineWeight025 = 25
        LineWeight030 = 30
        LineWeight035 = 35
        LineWeight040 = 40
        LineWeight050 = 50
        LineWeight053 = 53
        LineWeight060 = 60
        LineWeight070 = 70
        LineWeight080 = 80
        LineWeight090 = 90
        LineWeight100 = 100
        LineWeight106 = 106
        LineWeight120 = 120
        LineWeight140 = 140
        LineWeight158 = 158
        LineWeight200 = 200
        LineWeight211 = 211
    End Enum

    Public Enum DwgVersion
        AC1015 = 23
        AC1021 = 27
        AC1024 = 29
        AC1027 = 31
        AC1032 = 33
        AC1800 = 24
        Current = 33
    End Enum

    ''' <summary>
    ''' AutoCAD's TableCellType also has block and multiple-content cell kinds. Here every cell data
    ''' record starts as TextCell and nothing ever changes it.
    ''' </summary>
    Public Enum TableCellType
        TextCell = 1
    End Enum

    ''' <summary>
    ''' AutoCAD's HatchPatternType also has UserDefined (0) and CustomDefined (2). Only PreDefined
    ''' exists here.
    ''' </summary>
    Public Enum HatchPatternType
        PreDefined = 1
    End Enum

    ''' <summary>
    ''' In AutoCAD, HatchLoopTypes is a set of flags that also includes External (1), Polyline (2)
    ''' and others. Only Default and Outermost exist here, and AppendLoop ignores whichever value it
    ''' is given.
    ''' </summary>
    Public Enum HatchLoopTypes
        [Default] = 0
        Outermost = 16
    End Enum

    Public Enum MlineJustification
        Top = 0
        Zero = 1
        Bottom = 2
    End Enum

    ' ---- Hyperlinks, groups, layouts, draw order ----

    Public Class HyperLink
        Friend _name As String = ""
        Friend _description As String = ""

        Public Sub New()
        End Sub

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return _description
            End Get
            Set(value As String)
                _description = value
            End Set
        End Property
    End Class

    Public Class HyperLinkCollection
        Implements IEnumerable

        Friend _items As New List(Of HyperLink)

        Friend Sub New()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Friend Sub Add(name As String, description As String)
            _items.Add(New HyperLink With {._name = name, ._description = description})
        End Sub

        Public Sub Add(value As HyperLink)
            _items.Add(value)
        End Sub

        Public Sub RemoveAt(index As Integer)
            _items.RemoveAt(index)
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As HyperLink
            Get
                Return _items(index)
            End Get
        End Property

        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Friend Module DictHelp
        ' The key under which the owning dictionary holds the object, or "".
        Friend Function KeyInOwner(obj As DBObject) As String
            Dim owner As Object = TryCast(obj.OwnerId.Target, DBDictionary)
            If owner Is Nothing Then Return ""
            For Each e As Object In owner
                If TypeOf e.Value Is ObjectId AndAlso CType(e.Value, ObjectId) = obj.ObjectId Then Return CStr(e.Key)
            Next
            Return ""
        End Function
    End Module

    Public Class Group
        Inherits DBObject

        Friend _entities As New List(Of ObjectId)
        Friend _description As String = ""
        Friend _selectable As Boolean = True

        Friend Sub New()
        End Sub

        Public Sub New(grpdesc As String, selectable As Boolean)
            _description = If(grpdesc, "") : _selectable = selectable
        End Sub

        ' Adds the entities not already in the group.
        Public Sub Append(ids As ObjectIdCollection)
            For Each id As ObjectId In ids
                If Not _entities.Contains(id) Then _entities.Add(id)
            Next
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return KeyInOwner(Me)
            End Get
        End Property

        Public Function GetAllEntityIds() As ObjectId()
            Return _entities.ToArray
        End Function

        Public Sub Remove(id As ObjectId)
            _entities.Remove(id)
        End Sub

        Public Property Description As String
            Get
                Return _description
            End Get
            Set(value As String)
                _description = If(value, "")
            End Set
        End Property

        Public Property Selectable As Boolean
            Get
                Return _selectable
            End Get
            Set(value As Boolean)
                _selectable = value
            End Set
        End Property
    End Class

    Public Class Layout
        Inherits DBObject

        Friend _layoutName As String = ""
        Friend _blockTableRecordId As ObjectId
        Friend _tabOrder As Integer

        Friend Sub New()
        End Sub

        Friend Sub New(name As String, blockId As ObjectId, tabOrder As Integer)
            _layoutName = name : _blockTableRecordId = blockId : _tabOrder = tabOrder
        End Sub

        Public ReadOnly Property BlockTableRecordId As ObjectId
            Get
                Return _blockTableRecordId
            End Get
        End Property

        Public ReadOnly Property TabOrder As Integer
            Get
                Return _tabOrder
            End Get
        End Property

        Public Property LayoutName As String
            Get
                Return _layoutName
            End Get
            Set(value As String)
                If String.IsNullOrWhiteSpace(value) OrElse value.IndexOfAny("<>/\"":;?*|,=`".ToCharArray()) >= 0 Then
                    Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
                End If
                If String.Equals(_layoutName, "Model", StringComparison.OrdinalIgnoreCase) Then
                    Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.NotApplicable, ErrorStatus), "eNotApplicable")
                End If
                _layoutName = value
            End Set
        End Property
    End Class

    Public Class LayoutEventArgs
        Inherits EventArgs

        Private ReadOnly _name As String

        Friend Sub New(name As String)
            _name = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property
    End Class

    ' The one layout manager; the host raises LayoutSwitched when the current layout changes.
    Public Class LayoutManager
        Private Shared ReadOnly _current As New LayoutManager()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Current As LayoutManager
            Get
                Return _current
            End Get
        End Property

        Public Event LayoutSwitched As EventHandler(Of LayoutEventArgs)

        Friend Sub RaiseLayoutSwitched(name As String)
            RaiseEvent LayoutSwitched(Me, New LayoutEventArgs(name))
        End Sub

        ' The layout dictionary of the active drawing.
        Private Shared Function Layouts() As DBDictionary
            Dim db = ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
            Return CType(CType(db.NamedObjectsDictionaryId.Target, DBDictionary).GetAt("ACAD_LAYOUT").Target, DBDictionary)
        End Function

        ' The name of the current layout (CTAB); setting it switches layouts.
        Public Property CurrentLayout As String
            Get
                Return CStr(ApplicationServices.Application.GetSystemVariable("CTAB"))
            End Get
            Set(value As String)
                ApplicationServices.Application.SetSystemVariable("CTAB", value)
            End Set
        End Property

        ' A new paper layout, last in tab order, with its own paper space block.
        Public Function CreateLayout(newLayoutName As String) As ObjectId
            Dim d = Layouts(), bt = d._db.TableOf(Of BlockTableRecord)()
            If d.Contains(newLayoutName) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.DuplicateKey, ErrorStatus), "eDuplicateKey")
            Dim n = 0
            While bt.Has("*Paper_Space" & n) : n += 1 : End While
            Dim btr As New BlockTableRecord() With {.Name = "*Paper_Space" & n}
            bt.Add(btr)
            Dim tab = d.Cast(Of DBDictionaryEntry).Max(Function(e) CType(e.Value.Target, Layout)._tabOrder) + 1
            btr._layoutId = d.SetAt(newLayoutName, New Layout(newLayoutName, btr.ObjectId, tab))
            Return btr._layoutId
        End Function

        Public Sub RenameLayout(oldName As String, newName As String)
            Dim d = Layouts(), lay = CType(d.GetAt(oldName).Target, Layout)
            If d.Contains(newName) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.DuplicateKey, ErrorStatus), "eDuplicateKey")
            lay.LayoutName = newName
            d.Remove(oldName) : d.SetAt(newName, lay)
        End Sub

        ' Removes a paper layout and its space; the last one is only emptied and named Layout1 again, as the host does.
        Public Sub DeleteLayout(layoutName As String)
            Dim d = Layouts(), lay = CType(d.GetAt(layoutName).Target, Layout)
            If lay._layoutName.Equals("Model", StringComparison.OrdinalIgnoreCase) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.NotApplicable, ErrorStatus), "eNotApplicable")
            Dim btr = CType(lay._blockTableRecordId.Target, BlockTableRecord)
            If d._db.CurrentSpaceId = btr.ObjectId Then CurrentLayout = "Model"
            d.Remove(layoutName)
            If d.Cast(Of DBDictionaryEntry).Count > 1 Then
                Geo.Touch(lay) : lay.Erase() : Geo.Touch(btr) : btr.Erase()
            Else
                For Each e In btr.Entities() : Geo.Touch(e) : e.Erase() : Next
                lay._layoutName = "Layout1" : d.SetAt("Layout1", lay)
            End If
        End Sub
    End Class

    ' The drawing order of a block's entities; entities not listed come after, in the block's own order.
    Public Class DrawOrderTable
        Inherits DBObject

        Friend _order As New List(Of ObjectId)

        Friend Sub New()
        End Sub

        Private Sub Move(ids As ObjectIdCollection, toTop As Boolean)
            If ids Is Nothing Then Return
            Dim moving As New List(Of ObjectId)
            For Each id As ObjectId In ids
                If Not moving.Contains(id) Then moving.Add(id)
            Next
            Dim full As List(Of ObjectId) = FullOrder()
            full.RemoveAll(Function(x) moving.Contains(x))
            If toTop Then full.AddRange(moving) Else full.InsertRange(0, moving)
            _order = full
        End Sub

        Public Sub MoveToTop(objectIds As ObjectIdCollection)
            Move(objectIds, True)
        End Sub

        Public Sub MoveToBottom(objectIds As ObjectIdCollection)
            Move(objectIds, False)
        End Sub

        ' Every entity of the block from bottom to top (the mask, which entity kinds SORTENTS covers, changes nothing here).
        Public Function GetFullDrawOrder(honorSortentsMask As Byte) As ObjectIdCollection
            Return New ObjectIdCollection(FullOrder().ToArray())
        End Function

        ' The entities of the owning block from bottom to top.
        Friend Function FullOrder() As List(Of ObjectId)
            Dim result As New List(Of ObjectId)
            For Each id In _order
                If Not id.IsErased AndAlso Not result.Contains(id) Then result.Add(id)
            Next
            Dim btr As Object = OwnerId.Target
            If btr IsNot Nothing AndAlso TypeOf btr Is IEnumerable Then
                For Each id As ObjectId In DirectCast(btr, IEnumerable)
                    If Not id.IsErased AndAlso Not result.Contains(id) Then result.Add(id)
                Next
            End If
            Return result
        End Function
    End Class

    ' ---- Planar entities made of points ----

    ' A 2d solid: four corners (the third and fourth close the shape crosswise).
    Public Class Solid
        Inherits Entity

        Friend _points As Point3d() = New Point3d(3) {}
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _thickness As Double

        Friend Sub New()
        End Sub

        Public Sub New(pointer1 As Point3d, pointer2 As Point3d, pointer3 As Point3d, pointer4 As Point3d)
            _points = {pointer1, pointer2, pointer3, pointer4}
        End Sub

        Public Function GetPointAt(index As Short) As Point3d
            If index < 0 OrElse index > 3 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
            Return _points(index)
        End Function

        Public Sub SetPointAt(index As Short, value As Point3d)
            If index < 0 OrElse index > 3 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
            _points(index) = value
        End Sub

        Public Property Normal As Vector3d
            Get
                Return _normal
            End Get
            Set(value As Vector3d)
                _normal = value.GetNormal()
            End Set
        End Property

        ' The outline runs 1-2-4-3.
        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Return LineSegs({_points(0), _points(1), _points(3), _points(2)}, True)
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _thickness *= transform.ScaleFactor
            MyBase.TransformBy(transform)
            _normal = _normal.GetNormal()
        End Sub
    End Class

    Public Class Trace
        Inherits Entity

        Friend _points As Point3d() = New Point3d(3) {}
        Friend _normal As Vector3d = Vector3d.ZAxis

        Friend Sub New()
        End Sub

        Public Function GetPointAt(index As Short) As Point3d
            If index < 0 OrElse index > 3 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
            Return _points(index)
        End Function

        Public Sub SetPointAt(index As Short, value As Point3d)
            If index < 0 OrElse index > 3 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
            _points(index) = value
        End Sub

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Return LineSegs({_points(0), _points(1), _points(3), _points(2)}, True)
        End Function
    End Class

    ' A 3d face: three or four corners in order.
    Public Class Face
        Inherits Entity

        Friend _points As Point3d() = New Point3d(3) {}
        Friend _hidden As Boolean() = New Boolean(3) {}

        Friend Sub New()
        End Sub

        Public Sub New(pointer1 As Point3d, pointer2 As Point3d, pointer3 As Point3d, pointer4 As Point3d, edge1visibility As Boolean, edge2visibility As Boolean, edge3visibility As Boolean, edge4visibility As Boolean)
            _points = {pointer1, pointer2, pointer3, pointer4}
            _hidden = {Not edge1visibility, Not edge2visibility, Not edge3visibility, Not edge4visibility}
        End Sub

        Public Function GetVertexAt(index As Short) As Point3d
            If index < 0 OrElse index > 3 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
            Return _points(index)
        End Function

        Public Sub SetVertexAt(index As Short, point As Point3d)
            If index < 0 OrElse index > 3 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
            _points(index) = point
        End Sub

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Return LineSegs(_points, True)
        End Function
    End Class

    ' A hatch: boundary loops (points in the hatch plane) and a pattern name.
    Public Class Hatch
        Inherits Entity

        Friend _loops As New List(Of List(Of Point3d))
        Friend _pattern As String = "SOLID"
        Friend _elevation As Double
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _associative As Boolean
        Friend _patternScale As Double = 1.0

        Public Sub New()
        End Sub

        Public Sub SetHatchPattern(patType As HatchPatternType, patName As String)
            ' The pattern type is ignored and only the name is stored. AutoCAD keeps the type and
            ' reports it as the hatch's PatternType.
            _pattern = patName
        End Sub

        Public ReadOnly Property PatternName As String
            Get
                Return _pattern
            End Get
        End Property

        Public Property PatternAngle As Double

        ' The stand-in draws no pattern lines, so there is nothing to work out.
        Public Sub EvaluateHatch(underEstimateNumLines As Boolean)
        End Sub

        Public ReadOnly Property NumberOfLoops As Integer
            Get
                Return _loops.Count
            End Get
        End Property

        ' A loop as the stand-in keeps it: its points as straight polyline vertices.
        Public Function GetLoopAt(loopIndex As Integer) As HatchLoop
            Return New HatchLoop(_loops(loopIndex).Select(Function(p) New BulgeVertex(New Point2d(p.X, p.Y), 0)))
        End Function

        Public Property PatternScale As Double
            Get
                Return _patternScale
            End Get
            Set(value As Double)
                _patternScale = value
            End Set
        End Property

        Public Property Associative As Boolean
            Get
                Return _associative
            End Get
            Set(value As Boolean)
                _associative = value
            End Set
        End Property

        ' A loop traced along the outline of each entity (the stand-in keeps the points, not the link).
        Public Sub AppendLoop(loopType As HatchLoopTypes, dbObjIds As ObjectIdCollection)
            For Each id As ObjectId In dbObjIds
                Dim e As Entity = TryCast(id.Target, Entity)
                If e IsNot Nothing Then _loops.Add(Poly.Tessellate(e.GetSegments()))
            Next
        End Sub

        Public Property Elevation As Double
            Get
                Return _elevation
            End Get
            Set(value As Double)
                Dim dz As Double = value - _elevation
                _elevation = value
                For Each l In _loops
                    For i As Integer = 0 To l.Count - 1
                        l(i) = l(i).Add(_normal.MultiplyBy(dz))
                    Next
                Next
            End Set
        End Property

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            For Each l In _loops
                For i As Integer = 0 To l.Count - 1
                    Dim a As Point3d = l(i), b As Point3d = l((i + 1) Mod l.Count)
                    If a.DistanceTo(b) > 0 Then segs.Add(CurveSeg.Line(a, b))
                Next
            Next
            Return segs
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            MyBase.TransformBy(transform)
            _normal = _normal.GetNormal()
            If _loops.Count > 0 AndAlso _loops(0).Count > 0 Then _elevation = _loops(0)(0).GetAsVector().DotProduct(_normal)
        End Sub
    End Class

    Public Class HatchLoop
        Friend Sub New(vertices As IEnumerable(Of BulgeVertex))
            Polyline = New BulgeVertexCollection(vertices)
        End Sub

        ''' <summary>
        ''' In AutoCAD, a loop built from separate curves reports IsPolyline as False and exposes
        ''' its curves instead. Here every loop reports True and gives straight vertices with zero
        ''' bulge, whatever it was traced from.
        ''' </summary>
        Public ReadOnly Property IsPolyline As Boolean = True
        Public ReadOnly Property Polyline As BulgeVertexCollection
    End Class

    Public Class BulgeVertexCollection
        Inherits System.Collections.ObjectModel.Collection(Of BulgeVertex)

        Friend Sub New(vertices As IEnumerable(Of BulgeVertex))
            MyBase.New(vertices.ToList())
        End Sub
    End Class

    Public Class BulgeVertex
        Public Sub New(vertex As Point2d, bulge As Double)
            Me.Vertex = vertex : Me.Bulge = bulge
        End Sub

        Public Property Vertex As Point2d
        Public Property Bulge As Double
    End Class

    ' A wipeout: a polygon frame that masks what lies under it.
    Public Class Wipeout
        Inherits Entity

        Friend _points As New List(Of Point3d)
        Friend _normal As Vector3d = Vector3d.ZAxis

        Public Sub New()
        End Sub

        ' The boundary, as 2d points in the plane of the normal through the origin; it is closed if open.
        Public Sub SetFrom(points As Point2dCollection, normal As Vector3d)
            _normal = normal.GetNormal()
            Dim pl As New Plane(Point3d.Origin, _normal)
            _points = New List(Of Point3d)
            For Each p As Point2d In points
                _points.Add(If(_normal.IsParallelTo(Vector3d.ZAxis), New Point3d(p.X, p.Y, 0), pl.Point3dFrom(p)))
            Next
            If _points.Count > 1 AndAlso _points(0).DistanceTo(_points(_points.Count - 1)) > 0 Then _points.Add(_points(0))
        End Sub

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Return LineSegs(_points)
        End Function
    End Class

    ' A multiline: vertices along its centre line, drawn at a scale.
    Public Class Mline
        Inherits Entity

        Friend _vertices As New List(Of Point3d)
        Friend _closed As Boolean
        Friend _justification As MlineJustification = MlineJustification.Top
        Friend _scale As Double = 1.0
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _styleId As ObjectId

        Public Sub New()
        End Sub

        Public Sub AppendSegment(newVertex As Point3d)
            _vertices.Add(newVertex)
        End Sub

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return _vertices.Count
            End Get
        End Property

        Public Function VertexAt(index As Integer) As Point3d
            If index < 0 OrElse index >= _vertices.Count Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
            Return _vertices(index)
        End Function

        Public Sub MoveVertexAt(index As Integer, newPosition As Point3d)
            If index < 0 OrElse index >= _vertices.Count Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
            _vertices(index) = newPosition
        End Sub

        Public Property IsClosed As Boolean
            Get
                Return _closed
            End Get
            Set(value As Boolean)
                _closed = value
            End Set
        End Property

        Public Property Justification As MlineJustification
            Get
                Return _justification
            End Get
            Set(value As MlineJustification)
                _justification = value
            End Set
        End Property

        Public Property Scale As Double
            Get
                Return _scale
            End Get
            Set(value As Double)
                _scale = value
            End Set
        End Property

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            Dim n As Integer = _vertices.Count
            For i As Integer = 0 To If(_closed, n - 1, n - 2)
                Dim a As Point3d = _vertices(i), b As Point3d = _vertices((i + 1) Mod n)
                If a.DistanceTo(b) > 0 Then segs.Add(CurveSeg.Line(a, b))
            Next
            Return segs
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _scale *= transform.ScaleFactor
            MyBase.TransformBy(transform)
            _normal = _normal.GetNormal()
        End Sub
    End Class

    ' A paper space viewport: a rectangle on the sheet, optionally clipped by another entity.
    Public Class Viewport
        Inherits Entity

        Friend _center As Point3d
        Friend _width As Double = 10
        Friend _height As Double = 10
        Friend _locked As Boolean
        Friend _clipId As ObjectId
        Friend _clipOn As Boolean
        Friend _number As Integer

        Public Sub New()
        End Sub

        ' The centre, width and height of the viewport on the sheet.
        Public Property CenterPoint As Point3d
            Get
                Return _center
            End Get
            Set(value As Point3d)
                _center = value
            End Set
        End Property

        Public Property Width As Double
            Get
                Return _width
            End Get
            Set(value As Double)
                _width = value
            End Set
        End Property

        Public Property Height As Double
            Get
                Return _height
            End Get
            Set(value As Double)
                _height = value
            End Set
        End Property

        Public Property [On] As Boolean
        Friend _frozen As New List(Of ObjectId)

        ' Layers frozen in this viewport only.
        Public Sub FreezeLayersInViewport(layerIds As IEnumerator)
            While layerIds.MoveNext()
                If Not _frozen.Contains(CType(layerIds.Current, ObjectId)) Then _frozen.Add(CType(layerIds.Current, ObjectId))
            End While
        End Sub

        Public Sub ThawLayersInViewport(layerIds As IEnumerator)
            While layerIds.MoveNext()
                _frozen.Remove(CType(layerIds.Current, ObjectId))
            End While
        End Sub

        Public Function IsLayerFrozenInViewport(layerId As ObjectId) As Boolean
            Return _frozen.Contains(layerId)
        End Function
        Public Property ViewCenter As Point2d
        Public Property ViewHeight As Double = 10

        Public Property Locked As Boolean
            Get
                Return _locked
            End Get
            Set(value As Boolean)
                _locked = value
            End Set
        End Property

        Public Property NonRectClipEntityId As ObjectId
            Get
                Return _clipId
            End Get
            Set(value As ObjectId)
                _clipId = value
            End Set
        End Property

        Public Property NonRectClipOn As Boolean
            Get
                Return _clipOn
            End Get
            Set(value As Boolean)
                _clipOn = value
            End Set
        End Property

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim e As New Extents3d()
                e.AddPoint(New Point3d(_center.X - _width / 2, _center.Y - _height / 2, _center.Z))
                e.AddPoint(New Point3d(_center.X + _width / 2, _center.Y + _height / 2, _center.Z))
                Return e
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim f As Double = transform.ScaleFactor
            MyBase.TransformBy(transform)
            _width *= f : _height *= f
        End Sub
    End Class

    ' ---- Images ----

    Public MustInherit Class Image
        Inherits Entity

        Friend Sub New()
        End Sub
    End Class

    ' An image placed in the drawing: a corner and two edge vectors, tied to a definition.
    Public Class RasterImage
        Inherits Image

        Friend _origin As Point3d
        Friend _u As Vector3d = Vector3d.XAxis
        Friend _v As Vector3d = Vector3d.YAxis
        Friend _defId As ObjectId
        Friend _brightness As Short = 50
        Friend _contrast As Short = 50
        Friend _fade As Short
        Friend _clipped As Boolean
        Friend _clip As New List(Of Point2d)

        Public Sub New()
        End Sub

        Public Property ImageDefId As ObjectId
            Get
                Return _defId
            End Get
            Set(value As ObjectId)
                _defId = value
            End Set
        End Property

        Private ReadOnly Property Def As RasterImageDef
            Get
                Return TryCast(_defId.Target, RasterImageDef)
            End Get
        End Property

        Public Sub AssociateRasterDef(imageDef As RasterImageDef)
            If imageDef Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
            _defId = imageDef.ObjectId
            imageDef.UpgradeOpen()
            If Not imageDef._reactors.Contains(ObjectId) Then imageDef._reactors.Add(ObjectId)
        End Sub

        Public Property Orientation As CoordinateSystem3d
            Get
                Return New CoordinateSystem3d(_origin, _u, _v)
            End Get
            Set(value As CoordinateSystem3d)
                _origin = value.Origin : _u = value.Xaxis : _v = value.Yaxis
            End Set
        End Property

        Public ReadOnly Property Width As Double
            Get
                Return _u.Length
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Return _v.Length
            End Get
        End Property

        Public ReadOnly Property Rotation As Double
            Get
                Dim a As Double = Math.Atan2(_u.Y, _u.X)
                If a < 0 Then a += 2 * Math.PI
                Return a
            End Get
        End Property

        ' Drawing units per image (width, height).
        Public ReadOnly Property Scale As Vector2d
            Get
                Return New Vector2d(Width, Height)
            End Get
        End Property

        Private ReadOnly Property Pixels As Vector2d
            Get
                Dim d As RasterImageDef = Def
                If d Is Nothing OrElse d._width <= 0 OrElse d._height <= 0 Then Return New Vector2d(1, 1)
                Return New Vector2d(d._width, d._height)
            End Get
        End Property

        Public ReadOnly Property ImageWidth As Double
            Get
                Return Pixels.X
            End Get
        End Property

        Public ReadOnly Property ImageHeight As Double
            Get
                Return Pixels.Y
            End Get
        End Property

        ' The definition's key in the image dictionary.
        Public ReadOnly Property Name As String
            Get
                Dim d As RasterImageDef = Def
                Return If(d Is Nothing, "", KeyInOwner(d))
            End Get
        End Property

        ' Pixel (column, row from the top) to drawing coordinates.
        Public ReadOnly Property PixelToModelTransform As Matrix3d
            Get
                Dim px As Vector2d = Pixels
                Return Matrix3d.AlignCoordinateSystem(_origin.Add(_v), _u.MultiplyBy(1 / px.X), _v.MultiplyBy(-1 / px.Y), _u.CrossProduct(_v).GetNormal())
            End Get
        End Property

        Public Property Brightness As Short
            Get
                Return _brightness
            End Get
            Set(value As Short)
                _brightness = value
            End Set
        End Property

        Public Property Contrast As Short
            Get
                Return _contrast
            End Get
            Set(value As Short)
                _contrast = value
            End Set
        End Property

        Public Property Fade As Short
            Get
                Return _fade
            End Get
            Set(value As Short)
                _fade = value
            End Set
        End Property

        Public ReadOnly Property IsClipped As Boolean
            Get
                Return _clipped
            End Get
        End Property

        ' The clip boundary in pixel coordinates.
        Public Sub SetClipBoundary(type As ClipBoundaryType, points As Point2dCollection)
            ' The boundary type is ignored and the points are always taken as a polygon. In
            ' AutoCAD, a Rect boundary is given by two opposite corners. Here those two points
            ' become the closed list p0, p1, p0, which counts as clipped because it has three
            ' points but encloses no area.
            _clip = New List(Of Point2d)
            For Each p As Point2d In points
                _clip.Add(p)
            Next
            If _clip.Count > 1 AndAlso _clip(0).DistanceTo(_clip(_clip.Count - 1)) > 0 Then _clip.Add(_clip(0))
            _clipped = _clip.Count >= 3
        End Sub

        Public Function GetClipBoundary() As Point2dCollection
            Dim c As New Point2dCollection()
            If _clipped Then
                For Each p In _clip
                    c.Add(p)
                Next
            Else
                Dim px As Vector2d = Pixels
                For Each p In {New Point2d(0, 0), New Point2d(0, px.Y), New Point2d(px.X, px.Y), New Point2d(px.X, 0), New Point2d(0, 0)}
                    c.Add(p)
                Next
            End If
            Return c
        End Function

        ' The frame corners: lower left, upper left, upper right, lower right, and lower left again.
        Public Function GetVertices() As Point3dCollection
            Return New Point3dCollection({_origin, _origin.Add(_v), _origin.Add(_u).Add(_v), _origin.Add(_u), _origin})
        End Function

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim pts As New List(Of Point3d)
            If _clipped Then
                Dim m As Matrix3d = PixelToModelTransform
                For Each p In _clip
                    pts.Add(New Point3d(p.X, p.Y, 0).TransformBy(m))
                Next
            Else
                For Each p As Point3d In GetVertices()
                    pts.Add(p)
                Next
            End If
            Return LineSegs(pts)
        End Function
    End Class

    ' An image file known to the drawing; Load reads its pixel size and colour depth.
    Public Class RasterImageDef
        Inherits DBObject

        Friend _source As String = ""
        Friend _active As String = ""
        Friend _loaded As Boolean
        Friend _width As Double
        Friend _height As Double
        Friend _depth As Integer
        Friend _fileType As String = ""
        Friend _reactors As New List(Of ObjectId)

        Friend Const DictionaryKey As String = "ACAD_IMAGE_DICT"

        Public Sub New()
        End Sub

        Public Property SourceFileName As String
            Get
                Return _source
            End Get
            Set(value As String)
                _source = If(value, "")
                _active = ResolvePath(_source)
            End Set
        End Property

        Public ReadOnly Property ActiveFileName As String
            Get
                Return If(_active = "", _source, _active)
            End Get
        End Property

        Private Function ResolvePath(p As String) As String
            If p = "" OrElse File.Exists(p) Then Return p
            Dim dwg As String = If(Database IsNot Nothing, Database.Filename, Nothing)
            If Not String.IsNullOrEmpty(dwg) Then
                Dim c As String = Path.Combine(Path.GetDirectoryName(dwg), Path.GetFileName(p))
                If File.Exists(c) Then Return c
            End If
            Return p
        End Function

        Public ReadOnly Property Size As Vector2d
            Get
                Return New Vector2d(_width, _height)
            End Get
        End Property

        Public ReadOnly Property ColorDepth As Integer
            Get
                Return _depth
            End Get
        End Property

        Public ReadOnly Property FileType As String
            Get
                Return _fileType
            End Get
        End Property

        Public Sub Load()
            Dim f As String = ResolvePath(ActiveFileName)
            If Not File.Exists(f) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.FileNotFound, ErrorStatus), "eFileNotFound")
            _active = f
            Dim w, h, d As Integer
            Dim t As String = ""
            If Not ImageHeader.Read(f, w, h, d, t) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
            _width = w : _height = h : _depth = d : _fileType = t
            _loaded = True
        End Sub

        Public Sub Unload(modifyDatabase As Boolean)
            ' The modifyDatabase argument is ignored and only the loaded flag is cleared. In
            ' AutoCAD it decides whether the unload marks the database as modified. The stored
            ' pixel size, depth and file type stay as the last Load set them.
            _loaded = False
        End Sub

        ' How many images in the drawing use this definition.
        Public Function GetEntityCount(ByRef locked As Boolean) As Integer
            ' The locked result is always False here. In AutoCAD it reports whether any of the
            ' counted images lie on a locked layer.
            locked = False
            If Database Is Nothing Then Return 0
            Dim n As Integer = 0
            For Each o As DBObject In Database.Objects.Values
                Dim r As RasterImage = TryCast(o, RasterImage)
                If r IsNot Nothing AndAlso Not r.IsErased AndAlso r._defId = ObjectId Then n += 1
            Next
            Return n
        End Function

        Public Shared Function GetImageDictionary(database As Database) As ObjectId
            Dim nod As DBDictionary = TryCast(database.NamedObjectsDictionaryId.Target, DBDictionary)
            If nod Is Nothing Then Return ObjectId.Null
            Dim id As ObjectId = nod.Lookup(DictionaryKey)
            If id.IsNull OrElse id.IsErased Then Return ObjectId.Null
            Return id
        End Function

        Public Shared Function CreateImageDictionary(database As Database) As ObjectId
            Dim id As ObjectId = GetImageDictionary(database)
            If Not id.IsNull Then Return id
            Dim nod As DBDictionary = TryCast(database.NamedObjectsDictionaryId.Target, DBDictionary)
            nod.UpgradeOpen()
            Dim d As New DBDictionary()
            id = nod.SetAt(DictionaryKey, d)
            Dim tx As Transaction = database.TransactionManager.TopTransaction
            If tx IsNot Nothing Then tx.AddNewlyCreatedDBObject(d, True)
            Return id
        End Function
    End Class

    ' Pixel size, bits per pixel and kind read from an image file's header.
    Friend Module ImageHeader
        Friend Function Read(file As String, ByRef w As Integer, ByRef h As Integer, ByRef depth As Integer, ByRef kind As String) As Boolean
            Dim b As Byte() = IO.File.ReadAllBytes(file)
            If b.Length > 26 AndAlso b(0) = &H89 AndAlso b(1) = &H50 AndAlso b(2) = &H4E AndAlso b(3) = &H47 Then
                w = BE32(b, 16) : h = BE32(b, 20)
                Dim channels As Integer() = {1, 0, 3, 1, 2, 0, 4}
                depth = b(24) * If(b(25) < channels.Length, Math.Max(1, channels(b(25))), 1)
                kind = "PNG" : Return True
            End If
            If b.Length > 30 AndAlso b(0) = AscW("B"c) AndAlso b(1) = AscW("M"c) Then
                w = LE32(b, 18) : h = Math.Abs(LE32(b, 22)) : depth = b(28) Or (CInt(b(29)) << 8)
                kind = "BMP" : Return True
            End If
            If b.Length > 10 AndAlso b(0) = AscW("G"c) AndAlso b(1) = AscW("I"c) AndAlso b(2) = AscW("F"c) Then
                w = b(6) Or (CInt(b(7)) << 8) : h = b(8) Or (CInt(b(9)) << 8) : depth = (b(10) And 7) + 1
                kind = "GIF" : Return True
            End If
            If b.Length > 4 AndAlso b(0) = &HFF AndAlso b(1) = &HD8 Then
                Dim i As Integer = 2
                While i + 9 < b.Length
                    If b(i) <> &HFF Then i += 1 : Continue While
                    Dim m As Byte = b(i + 1)
                    If m >= &HC0 AndAlso m <= &HCF AndAlso m <> &HC4 AndAlso m <> &HC8 AndAlso m <> &HCC Then
                        h = (CInt(b(i + 5)) << 8) Or b(i + 6) : w = (CInt(b(i + 7)) << 8) Or b(i + 8) : depth = b(i + 4) * b(i + 9)
                        kind = "JPG" : Return True
                    End If
                    i += 2 + ((CInt(b(i + 2)) << 8) Or b(i + 3))
                End While
                Return False
            End If
            If b.Length > 8 AndAlso ((b(0) = &H49 AndAlso b(1) = &H49) OrElse (b(0) = &H4D AndAlso b(1) = &H4D)) Then
                Return ReadTiff(b, w, h, depth, kind)
            End If
            Return False
        End Function

        Private Function ReadTiff(b As Byte(), ByRef w As Integer, ByRef h As Integer, ByRef depth As Integer, ByRef kind As String) As Boolean
            Dim le As Boolean = b(0) = &H49
            Dim u16 = Function(o As Integer) As Integer
                          Return If(le, b(o) Or (CInt(b(o + 1)) << 8), (CInt(b(o)) << 8) Or b(o + 1))
                      End Function
            Dim u32 = Function(o As Integer) As Integer
                          Return If(le, LE32(b, o), BE32(b, o))
                      End Function
            Dim ifd As Integer = u32(4)
            If ifd <= 0 OrElse ifd + 2 > b.Length Then Return False
            Dim n As Integer = u16(ifd)
            Dim bits As Integer = 1, samples As Integer = 1
            For k As Integer = 0 To n - 1
                Dim e As Integer = ifd + 2 + k * 12
                If e + 12 > b.Length Then Exit For
                Dim tag As Integer = u16(e), typ As Integer = u16(e + 2)
                Dim v As Integer = If(typ = 3, u16(e + 8), u32(e + 8))
                Select Case tag
                    Case 256 : w = v
                    Case 257 : h = v
                    Case 258 : bits = v
                    Case 277 : samples = v
                End Select
            Next
            depth = bits * samples : kind = "TIF"
            Return w > 0 AndAlso h > 0
        End Function

        Private Function BE32(b As Byte(), o As Integer) As Integer
            Return (CInt(b(o)) << 24) Or (CInt(b(o + 1)) << 16) Or (CInt(b(o + 2)) << 8) Or b(o + 3)
        End Function

        Private Function LE32(b As Byte(), o As Integer) As Integer
            Return b(o) Or (CInt(b(o + 1)) << 8) Or (CInt(b(o + 2)) << 16) Or (CInt(b(o + 3)) << 24)
        End Function
    End Module

    ' ---- Regions, solids, surfaces, meshes ----

    ' Polygon maths for regions and solids.
    Friend Module Poly
        ' Arcs become chords of at most 5 degrees.
        Friend Function Tessellate(segs As List(Of CurveSeg)) As List(Of Point3d)
            Dim pts As New List(Of Point3d)
            For Each s In segs
                Dim n As Integer = If(s.IsArc, Math.Max(2, CInt(Math.Ceiling(Math.Abs(s.A1 - s.A0) / (Math.PI / 36)))), 1)
                If pts.Count = 0 Then pts.Add(s.PointAt(0))
                For i As Integer = 1 To n
                    pts.Add(s.PointAt(i / CDbl(n)))
                Next
            Next
            If pts.Count > 1 AndAlso pts(0).DistanceTo(pts(pts.Count - 1)) <= 0.000000001 Then pts.RemoveAt(pts.Count - 1)
            Return pts
        End Function

        Friend Function NormalOf(pts As List(Of Point3d)) As Vector3d
            Dim n As New Vector3d(0, 0, 0)
            For i As Integer = 0 To pts.Count - 1
                Dim a As Point3d = pts(i), b As Point3d = pts((i + 1) Mod pts.Count)
                n = n.Add(New Vector3d((a.Y - b.Y) * (a.Z + b.Z), (a.Z - b.Z) * (a.X + b.X), (a.X - b.X) * (a.Y + b.Y)))
            Next
            Return n.MultiplyBy(0.5)
        End Function

        Friend Function Area(pts As List(Of Point3d)) As Double
            Return NormalOf(pts).Length
        End Function

        Friend Function Perimeter(pts As List(Of Point3d)) As Double
            Dim p As Double = 0
            For i As Integer = 0 To pts.Count - 1
                p += pts(i).DistanceTo(pts((i + 1) Mod pts.Count))
            Next
            Return p
        End Function

        ' Ear clipping; the polygon is taken counterclockwise about n.
        Friend Function Triangulate(pts As List(Of Point3d), n As Vector3d) As List(Of Integer())
            Dim tris As New List(Of Integer())
            Dim idx As New List(Of Integer)(Enumerable.Range(0, pts.Count))
            If NormalOf(pts).DotProduct(n) < 0 Then idx.Reverse()
            Dim guard As Integer = 0
            While idx.Count > 3 AndAlso guard < 10000
                guard += 1
                Dim clipped As Boolean = False
                For i As Integer = 0 To idx.Count - 1
                    Dim a As Integer = idx((i + idx.Count - 1) Mod idx.Count), b As Integer = idx(i), c As Integer = idx((i + 1) Mod idx.Count)
                    Dim cr As Double = pts(a).GetVectorTo(pts(b)).CrossProduct(pts(b).GetVectorTo(pts(c))).DotProduct(n)
                    If cr <= 0 Then Continue For
                    Dim inside As Boolean = False
                    For Each k In idx
                        If k = a OrElse k = b OrElse k = c Then Continue For
                        If InTri(pts(k), pts(a), pts(b), pts(c), n) Then inside = True : Exit For
                    Next
                    If inside Then Continue For
                    tris.Add({a, b, c})
                    idx.RemoveAt(i)
                    clipped = True
                    Exit For
                Next
                If Not clipped Then Exit While
            End While
            If idx.Count = 3 Then tris.Add({idx(0), idx(1), idx(2)})
            Return tris
        End Function

        Private Function InTri(p As Point3d, a As Point3d, b As Point3d, c As Point3d, n As Vector3d) As Boolean
            Dim d1 As Double = a.GetVectorTo(b).CrossProduct(a.GetVectorTo(p)).DotProduct(n)
            Dim d2 As Double = b.GetVectorTo(c).CrossProduct(b.GetVectorTo(p)).DotProduct(n)
            Dim d3 As Double = c.GetVectorTo(a).CrossProduct(c.GetVectorTo(p)).DotProduct(n)
            Return d1 >= 0 AndAlso d2 >= 0 AndAlso d3 >= 0
        End Function
    End Module

    ' A region: closed planar loops.
    Public Class Region
        Inherits Entity

        Friend _loops As New List(Of List(Of Point3d))
        Friend _normal As Vector3d = Vector3d.ZAxis

        Friend Sub New()
        End Sub

        ' One region for each closed curve, or for each chain of curves that meet end to end and close.
        Public Shared Function CreateFromCurves(curveSegments As DBObjectCollection) As DBObjectCollection
            Dim result As New DBObjectCollection()
            Dim open As New List(Of List(Of CurveSeg))
            Dim template As Entity = Nothing
            For Each o As DBObject In curveSegments
                Dim e As Entity = TryCast(o, Entity)
                If e Is Nothing Then Continue For
                If template Is Nothing Then template = e
                Dim segs As List(Of CurveSeg) = e.GetSegments()
                If segs.Count = 0 Then Continue For
                If segs(0).P0.DistanceTo(segs(segs.Count - 1).P1) <= Geo.Tol Then
                    result.Add(MakeRegion(segs, e))
                Else
                    open.Add(segs)
                End If
            Next
            ' Chain open pieces head to tail.
            While open.Count > 0
                Dim chain As New List(Of CurveSeg)(open(0))
                open.RemoveAt(0)
                Dim grew As Boolean = True
                While grew AndAlso chain(0).P0.DistanceTo(chain(chain.Count - 1).P1) > Geo.Tol
                    grew = False
                    Dim tail As Point3d = chain(chain.Count - 1).P1
                    For k As Integer = 0 To open.Count - 1
                        Dim s As List(Of CurveSeg) = open(k)
                        If s(0).P0.DistanceTo(tail) <= Geo.Tol Then
                            chain.AddRange(s)
                        ElseIf s(s.Count - 1).P1.DistanceTo(tail) <= Geo.Tol Then
                            For j As Integer = s.Count - 1 To 0 Step -1
                                chain.Add(s(j).Reversed())
                            Next
                        Else
                            Continue For
                        End If
                        open.RemoveAt(k) : grew = True : Exit For
                    Next
                End While
                If chain(0).P0.DistanceTo(chain(chain.Count - 1).P1) <= Geo.Tol Then result.Add(MakeRegion(chain, template))
            End While
            If result.Count = 0 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
            Return result
        End Function

        Private Shared Function MakeRegion(segs As List(Of CurveSeg), template As Entity) As Region
            Dim r As New Region()
            If template IsNot Nothing Then r.SetPropertiesFrom(template)
            Dim pts As List(Of Point3d) = Poly.Tessellate(segs)
            r._loops.Add(pts)
            Dim n As Vector3d = Poly.NormalOf(pts)
            ' A polyline's region keeps the polyline's normal, whichever way its loop runs.
            If TypeOf template Is Polyline AndAlso n.DotProduct(CType(template, Polyline).Normal) < 0 Then n = n.Negate()
            If Not n.IsZeroLength Then r._normal = n.GetNormal()
            Return r
        End Function

        ' Union merges both regions' loops where they overlap or share edges; subtraction and intersection are not supported.
        Public Sub BooleanOperation(operation As BooleanOperationType, otherRegion As Region)
            If operation <> BooleanOperationType.BoolUnite Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.NotApplicable, ErrorStatus), "eNotApplicable")
            ' Every loop runs counterclockwise about the normal, so an edge two loops share runs once each way and drops out.
            ' Edges are cut where they cross the other region's edges; the pieces inside the other region drop out too.
            Dim ccw = Function(r As Region) r._loops.Select(Function(l) If(Poly.NormalOf(l).DotProduct(_normal) < 0, Enumerable.Reverse(l).ToList(), l)).ToList()
            Dim mine = ccw(Me), theirs = ccw(otherRegion)
            Dim minePcs = Pieces(mine, theirs), theirPcs = Pieces(theirs, mine)
            Dim edges = minePcs.Concat(theirPcs).ToList()
            Dim kept = edges.Where(Function(e) Not edges.Any(Function(o) o(0).DistanceTo(e(1)) <= Geo.Tol AndAlso o(1).DistanceTo(e(0)) <= Geo.Tol) AndAlso
                                       Not Inside(e(0) + (e(1) - e(0)) * 0.5, If(minePcs.Contains(e), theirs, mine))).ToList()
            If kept.Count = edges.Count Then
                _loops.AddRange(otherRegion._loops.Select(Function(l) New List(Of Point3d)(l)))
            Else
                _loops.Clear()
                While kept.Count > 0
                    Dim lp As New List(Of Point3d), cur As Point3d() = kept(0)
                    kept.RemoveAt(0)
                    Do
                        lp.Add(cur(0))
                        Dim nxt As Integer = kept.FindIndex(Function(e) e(0).DistanceTo(cur(1)) <= Geo.Tol)
                        If nxt < 0 Then Exit Do
                        cur = kept(nxt) : kept.RemoveAt(nxt)
                    Loop
                    _loops.Add(lp)
                End While
            End If
            otherRegion._loops.Clear()
        End Sub

        ' The edges of loops a, cut where they cross the edges of loops b.
        Private Shared Function Pieces(a As List(Of List(Of Point3d)), b As List(Of List(Of Point3d))) As List(Of Point3d())
            Dim bSegs = b.SelectMany(Function(l) Geo.LineSegs(l, True)).ToList()
            Dim result As New List(Of Point3d())
            For Each l In a
                For i As Integer = 0 To l.Count - 1
                    Dim p0 = l(i), p1 = l((i + 1) Mod l.Count)
                    Dim cuts = bSegs.SelectMany(Function(s) Geo.Intersect(CurveSeg.Line(p0, p1), s, False, False)).Concat({p0, p1}).OrderBy(Function(p) p.DistanceTo(p0)).ToList()
                    For k As Integer = 0 To cuts.Count - 2
                        If cuts(k).DistanceTo(cuts(k + 1)) > Geo.Tol Then result.Add({cuts(k), cuts(k + 1)})
                    Next
                Next
            Next
            Return result
        End Function

        ' Whether p lies inside loops (even-odd, in the plane of the normal); a point on an edge is not.
        Private Function Inside(p As Point3d, loops As List(Of List(Of Point3d))) As Boolean
            Dim q = Geo.ToOcs(p, _normal), hit = False
            For Each l In loops
                For i As Integer = 0 To l.Count - 1
                    Dim a = Geo.ToOcs(l(i), _normal), c = Geo.ToOcs(l((i + 1) Mod l.Count), _normal), d = c - a
                    If d.Length > 0 AndAlso (a + d * Math.Max(0, Math.Min(1, (q - a).DotProduct(d) / d.DotProduct(d)))).DistanceTo(q) <= Geo.Tol Then Return False
                    If (a.Y > q.Y) <> (c.Y > q.Y) AndAlso q.X < a.X + (q.Y - a.Y) * (c.X - a.X) / (c.Y - a.Y) Then hit = Not hit
                Next
            Next
            Return hit
        End Function

        Friend ReadOnly Property Area As Double
            Get
                Return _loops.Sum(Function(l) Poly.Area(l))
            End Get
        End Property

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            For Each l In _loops
                For i As Integer = 0 To l.Count - 1
                    Dim a As Point3d = l(i), b As Point3d = l((i + 1) Mod l.Count)
                    If a.DistanceTo(b) > 0 Then segs.Add(CurveSeg.Line(a, b))
                Next
            Next
            Return segs
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            MyBase.TransformBy(transform)
            _normal = _normal.GetNormal()
        End Sub

        Public Overrides Sub Explode(entitySet As DBObjectCollection)
            For Each s In GetSegments()
                Dim l As New Line(s.P0, s.P1)
                l.SetPropertiesFrom(Me)
                entitySet.Add(l)
            Next
        End Sub
    End Class

    Public Structure Solid3dMassProperties
        Friend _volume As Double
        Friend _centroid As Point3d
        Friend _moments, _products, _principal, _radii As Vector3d

        Public ReadOnly Property Volume As Double
            Get
                Return _volume
            End Get
        End Property

        Public ReadOnly Property Centroid As Point3d
            Get
                Return _centroid
            End Get
        End Property

        Public ReadOnly Property MomentsOfIntertia As Vector3d
            Get
                Return _moments
            End Get
        End Property

        Public ReadOnly Property ProductsOfIntertia As Vector3d
            Get
                Return _products
            End Get
        End Property

        Public ReadOnly Property PrincipalMoments As Vector3d
            Get
                Return _principal
            End Get
        End Property

        Public ReadOnly Property RadiiOfGyration As Vector3d
            Get
                Return _radii
            End Get
        End Property
    End Structure

    ' A triangle mesh kept by solids, surfaces and subdivision meshes.
    Friend Class MeshData
        Friend Vertices As New List(Of Point3d)
        Friend Faces As New List(Of Integer())

        ' Closed when every edge is shared by exactly two faces in opposite directions.
        Friend Function IsClosed() As Boolean
            If Faces.Count = 0 Then Return False
            Dim edges As New Dictionary(Of Long, Integer)
            For Each face In Faces
                For i As Integer = 0 To face.Length - 1
                    Dim a As Long = face(i), b As Long = face((i + 1) Mod face.Length)
                    Dim k As Long = a * 1000000000L + b
                    edges(k) = If(edges.ContainsKey(k), edges(k), 0) + 1
                Next
            Next
            For Each kv In edges
                Dim a As Long = kv.Key \ 1000000000L, b As Long = kv.Key Mod 1000000000L
                Dim back As Integer = 0
                If kv.Value <> 1 OrElse Not edges.TryGetValue(b * 1000000000L + a, back) OrElse back <> 1 Then Return False
            Next
            Return True
        End Function

        Friend Function Triangles() As List(Of Point3d())
            Dim t As New List(Of Point3d())
            For Each face In Faces
                For i As Integer = 1 To face.Length - 2
                    t.Add({Vertices(face(0)), Vertices(face(i)), Vertices(face(i + 1))})
                Next
            Next
            Return t
        End Function

        Friend Function SurfaceArea() As Double
            Return Triangles().Sum(Function(t) t(0).GetVectorTo(t(1)).CrossProduct(t(0).GetVectorTo(t(2))).Length / 2)
        End Function

        ' Volume integrals over the closed mesh (divergence theorem on signed tetrahedra from the origin).
        Friend Function MassProperties() As Solid3dMassProperties
            Dim v As Double = 0, cx As Double = 0, cy As Double = 0, cz As Double = 0
            Dim xx As Double = 0, yy As Double = 0, zz As Double = 0, xy As Double = 0, yz As Double = 0, zx As Double = 0
            For Each t In Triangles()
                Dim a As Point3d = t(0), b As Point3d = t(1), c As Point3d = t(2)
                Dim d As Double = a.GetAsVector().DotProduct(b.GetAsVector().CrossProduct(c.GetAsVector()))
                v += d / 6
                cx += d * (a.X + b.X + c.X) / 24 : cy += d * (a.Y + b.Y + c.Y) / 24 : cz += d * (a.Z + b.Z + c.Z) / 24
                xx += d * Sq(a.X, b.X, c.X) / 60 : yy += d * Sq(a.Y, b.Y, c.Y) / 60 : zz += d * Sq(a.Z, b.Z, c.Z) / 60
                xy += d * Pr(a.X, b.X, c.X, a.Y, b.Y, c.Y) / 120
                yz += d * Pr(a.Y, b.Y, c.Y, a.Z, b.Z, c.Z) / 120
                zx += d * Pr(a.Z, b.Z, c.Z, a.X, b.X, c.X) / 120
            Next
            Dim mp As New Solid3dMassProperties()
            If v < 0 Then v = -v : cx = -cx : cy = -cy : cz = -cz : xx = -xx : yy = -yy : zz = -zz : xy = -xy : yz = -yz : zx = -zx
            mp._volume = v
            If v > 0 Then mp._centroid = New Point3d(cx / v, cy / v, cz / v)
            mp._moments = New Vector3d(yy + zz, zz + xx, xx + yy)
            mp._products = New Vector3d(yz, zx, xy)
            If v > 0 Then
                Dim g As Point3d = mp._centroid
                Dim ixx As Double = (yy - v * g.Y * g.Y) + (zz - v * g.Z * g.Z)
                Dim iyy As Double = (zz - v * g.Z * g.Z) + (xx - v * g.X * g.X)
                Dim izz As Double = (xx - v * g.X * g.X) + (yy - v * g.Y * g.Y)
                Dim ixy As Double = -(xy - v * g.X * g.Y), iyz As Double = -(yz - v * g.Y * g.Z), izx As Double = -(zx - v * g.Z * g.X)
                Dim ev As Double() = Eigen3({{ixx, ixy, izx}, {ixy, iyy, iyz}, {izx, iyz, izz}})
                mp._principal = New Vector3d(ev(0), ev(1), ev(2))
                mp._radii = New Vector3d(Math.Sqrt(Math.Abs(mp._moments.X) / v), Math.Sqrt(Math.Abs(mp._moments.Y) / v), Math.Sqrt(Math.Abs(mp._moments.Z) / v))
            End If
            Return mp
        End Function

        Private Shared Function Sq(a As Double, b As Double, c As Double) As Double
            Return a * a + b * b + c * c + a * b + b * c + c * a
        End Function

        Private Shared Function Pr(a1 As Double, b1 As Double, c1 As Double, a2 As Double, b2 As Double, c2 As Double) As Double
            Return 2 * (a1 * a2 + b1 * b2 + c1 * c2) + a1 * b2 + a2 * b1 + b1 * c2 + b2 * c1 + c1 * a2 + c2 * a1
        End Function

        ' Eigenvalues of a symmetric 3x3 matrix by Jacobi rotations, ascending.
        Private Shared Function Eigen3(m As Double(,)) As Double()
            Dim a As Double(,) = DirectCast(m.Clone(), Double(,))
            For sweep As Integer = 0 To 50
                Dim off As Double = Math.Abs(a(0, 1)) + Math.Abs(a(0, 2)) + Math.Abs(a(1, 2))
                If off < 1.0E-15 Then Exit For
                For p As Integer = 0 To 1
                    For q As Integer = p + 1 To 2
                        If Math.Abs(a(p, q)) < 1.0E-300 Then Continue For
                        Dim theta As Double = (a(q, q) - a(p, p)) / (2 * a(p, q))
                        Dim t As Double = Math.Sign(theta) / (Math.Abs(theta) + Math.Sqrt(theta * theta + 1))
                        If theta = 0 Then t = 1
                        Dim c As Double = 1 / Math.Sqrt(t * t + 1), s As Double = t * c
                        For k As Integer = 0 To 2
                            Dim akp As Double = a(k, p), akq As Double = a(k, q)
                            a(k, p) = c * akp - s * akq : a(k, q) = s * akp + c * akq
                        Next
                        For k As Integer = 0 To 2
                            Dim apk As Double = a(p, k), aqk As Double = a(q, k)
                            a(p, k) = c * apk - s * aqk : a(q, k) = s * apk + c * aqk
                        Next
                    Next
                Next
            Next
            Dim ev As Double() = {a(0, 0), a(1, 1), a(2, 2)}
            Array.Sort(ev)
            Return ev
        End Function

        ' A closed prism: the profile, its copy moved by the extrusion vector, and the side walls.
        Friend Shared Function Prism(profile As List(Of Point3d), extrusion As Vector3d) As MeshData
            Dim m As New MeshData()
            Dim n As Integer = profile.Count
            Dim pts As New List(Of Point3d)(profile)
            If Poly.NormalOf(pts).DotProduct(extrusion) < 0 Then pts.Reverse()
            m.Vertices.AddRange(pts)
            For Each p In pts
                m.Vertices.Add(p.Add(extrusion))
            Next
            Dim nrm As Vector3d = extrusion.GetNormal()
            For Each t In Poly.Triangulate(pts, nrm)
                m.Faces.Add({t(2), t(1), t(0)})
                m.Faces.Add({t(0) + n, t(1) + n, t(2) + n})
            Next
            For i As Integer = 0 To n - 1
                Dim j As Integer = (i + 1) Mod n
                m.Faces.Add({i, j, j + n, i + n})
            Next
            Return m
        End Function
    End Class

    Public Class Solid3d
        Inherits Entity

        Friend _mesh As New MeshData()

        Public Sub New()
        End Sub

        ' Writes the solid's triangles as an STL file (ASCII only in the stand-in).
        Public Sub StlOut(fileName As String, asciiFormat As Boolean)
            If Not asciiFormat Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.NotApplicable, ErrorStatus), "eNotApplicable")
            Dim ci = Globalization.CultureInfo.InvariantCulture
            Dim sb As New Text.StringBuilder("solid stand-in" & vbLf)
            For Each t In _mesh.Triangles()
                Dim n As Vector3d = t(0).GetVectorTo(t(1)).CrossProduct(t(0).GetVectorTo(t(2)))
                If n.Length > 0 Then n = n.GetNormal()
                sb.AppendFormat(ci, " facet normal {0} {1} {2}" & vbLf & "  outer loop" & vbLf, n.X, n.Y, n.Z)
                For Each p In t
                    sb.AppendFormat(ci, "   vertex {0:R} {1:R} {2:R}" & vbLf, p.X, p.Y, p.Z)
                Next
                sb.Append("  endloop" & vbLf & " endfacet" & vbLf)
            Next
            IO.File.WriteAllText(fileName, sb.Append("endsolid stand-in" & vbLf).ToString())
        End Sub

        ' Extrudes the region's outer loop by height along its normal; the taper angle must be 0.
        Public Sub Extrude(region As Region, height As Double, taperAngle As Double)
            If region Is Nothing OrElse region._loops.Count = 0 OrElse height = 0 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
            If taperAngle <> 0 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.NotApplicable, ErrorStatus), "eNotApplicable")
            Dim outer As List(Of Point3d) = region._loops.OrderByDescending(Function(l) Poly.Area(l)).First()
            _mesh = MeshData.Prism(outer, region._normal.MultiplyBy(height))
        End Sub

        ' Sweeps the region's outer loop from where it lies along the path's course (arcs as chords),
        ' turned at each path point as the path's direction turns from its start; the taper angle must be 0.
        Public Sub ExtrudeAlongPath(region As Region, path As Curve, taperAngle As Double)
            If region Is Nothing OrElse region._loops.Count = 0 OrElse path Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
            If taperAngle <> 0 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.NotApplicable, ErrorStatus), "eNotApplicable")
            Dim sta As List(Of Point3d) = Poly.Tessellate(path.GetSegments())
            If path.Closed Then sta.Add(sta(0))
            If sta.Count < 2 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
            Dim dirs As New List(Of Vector3d)
            For k As Integer = 0 To sta.Count - 1
                dirs.Add(sta(Math.Max(k - 1, 0)).GetVectorTo(sta(Math.Min(k + 1, sta.Count - 1))).GetNormal())
            Next
            Dim prf As New List(Of Point3d)(region._loops.OrderByDescending(Function(l) Poly.Area(l)).First())
            If Poly.NormalOf(prf).DotProduct(dirs(0)) < 0 Then prf.Reverse()
            Dim ctr As New Point3d(prf.Average(Function(p) p.X), prf.Average(Function(p) p.Y), prf.Average(Function(p) p.Z))
            Dim m As New MeshData()
            For k As Integer = 0 To sta.Count - 1
                Dim ax As Vector3d = dirs(0).CrossProduct(dirs(k))
                Dim xf As Matrix3d = Matrix3d.Displacement(sta(0).GetVectorTo(sta(k)))
                If ax.Length > 0.000000001 Then xf = xf.PostMultiplyBy(Matrix3d.Rotation(Math.Acos(Math.Max(-1, Math.Min(1, dirs(0).DotProduct(dirs(k))))), ax, ctr))
                For Each p In prf
                    m.Vertices.Add(p.TransformBy(xf))
                Next
            Next
            Dim n As Integer = prf.Count, off As Integer = n * (sta.Count - 1)
            For Each t In Poly.Triangulate(prf, dirs(0))
                m.Faces.Add({t(2), t(1), t(0)})
                m.Faces.Add({t(0) + off, t(1) + off, t(2) + off})
            Next
            For r As Integer = 0 To sta.Count - 2
                For i As Integer = 0 To n - 1
                    Dim j As Integer = (i + 1) Mod n
                    m.Faces.Add({i + r * n, j + r * n, j + (r + 1) * n, i + (r + 1) * n})
                Next
            Next
            _mesh = m
        End Sub

        ' Surface area.
        Public ReadOnly Property Area As Double
            Get
                Return _mesh.SurfaceArea()
            End Get
        End Property

        Public ReadOnly Property MassProperties As Solid3dMassProperties
            Get
                Return _mesh.MassProperties()
            End Get
        End Property

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                If _mesh.Vertices.Count = 0 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eNullExtents")
                Return TextHelp.ExtentsOf(_mesh.Vertices)
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            For i As Integer = 0 To _mesh.Vertices.Count - 1
                _mesh.Vertices(i) = _mesh.Vertices(i).TransformBy(transform)
            Next
            If transform.Determinant3 < 0 Then
                For i As Integer = 0 To _mesh.Faces.Count - 1
                    Array.Reverse(_mesh.Faces(i))
                Next
            End If
        End Sub
    End Class

    Public Class Surface
        Inherits Entity

        Friend _mesh As New MeshData()
        Friend _uIso As Integer = 6
        Friend _vIso As Integer = 6

        Public Sub New()
        End Sub

        Public Property UIsoLineDensity As Integer
            Get
                Return _uIso
            End Get
            Set(value As Integer)
                _uIso = value
            End Set
        End Property

        Public Property VIsoLineDensity As Integer
            Get
                Return _vIso
            End Get
            Set(value As Integer)
                _vIso = value
            End Set
        End Property

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                If _mesh.Vertices.Count = 0 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eNullExtents")
                Return TextHelp.ExtentsOf(_mesh.Vertices)
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            For i As Integer = 0 To _mesh.Vertices.Count - 1
                _mesh.Vertices(i) = _mesh.Vertices(i).TransformBy(transform)
            Next
        End Sub
    End Class

    ' A subdivision mesh: vertices, faces (each a count then indices) and face colours; smoothing is not computed.
    Public Class SubDMesh
        Inherits Entity

        Friend _mesh As New MeshData()
        Friend _level As Integer
        Friend _faceColors As New Dictionary(Of Integer, String)

        Public Sub New()
        End Sub

        Public Sub SetSubDMesh(vertexArray As Point3dCollection, indexArray As Int32Collection, smoothLevel As Integer)
            Dim m As New MeshData()
            For Each p As Point3d In vertexArray
                m.Vertices.Add(p)
            Next
            Dim idx As List(Of Integer) = indexArray.Items
            Dim i As Integer = 0
            While i < idx.Count
                Dim n As Integer = idx(i)
                If n < 3 OrElse i + n > idx.Count - 1 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
                Dim f(n - 1) As Integer
                For k As Integer = 0 To n - 1
                    f(k) = idx(i + 1 + k)
                    If f(k) < 0 OrElse f(k) >= m.Vertices.Count Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
                Next
                m.Faces.Add(f)
                i += n + 1
            End While
            _mesh = m
            _level = smoothLevel
            _faceColors.Clear()
        End Sub

        Public ReadOnly Property SmoothLevel As Integer
            Get
                Return _level
            End Get
        End Property

        ' The faces of a subdivision mesh, surface or solid as a vertex list and a face list (count then indices).
        Public Shared Function GetObjectMesh(entity As Entity, faceterData As MeshFaceterData) As MeshDataCollection
            Dim m As MeshData = Nothing
            If TypeOf entity Is SubDMesh Then m = DirectCast(entity, SubDMesh)._mesh
            If TypeOf entity Is Surface Then m = DirectCast(entity, Surface)._mesh
            If TypeOf entity Is Solid3d Then m = DirectCast(entity, Solid3d)._mesh
            If TypeOf entity Is PolyFaceMesh Then m = DirectCast(entity, PolyFaceMesh).FaceMesh()
            If TypeOf entity Is PolygonMesh Then m = DirectCast(entity, PolygonMesh).FaceMesh()
            If m Is Nothing OrElse m.Faces.Count = 0 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
            Dim r As New MeshDataCollection()
            For Each p As Point3d In m.Vertices
                r.VertexArray.Add(p)
            Next
            For Each f As Integer() In m.Faces
                r.FaceArray.Add(f.Length)
                For Each i As Integer In f
                    r.FaceArray.Add(i)
                Next
            Next
            Return r
        End Function

        Public Sub SetSubentColor(id As SubentityId, color As Autodesk.AutoCAD.Colors.Color)
            Dim k As Integer = CInt(id.IndexPtr.ToInt64())
            If k < 0 OrElse k >= _mesh.Faces.Count Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
            _faceColors(k) = color.ToText()
        End Sub

        Public Function ConvertToSurface(convertAsSmooth As Boolean, optimize As Boolean) As Surface
            If _mesh.Faces.Count = 0 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
            ' Both flags are ignored. The surface gets an exact copy of the mesh faces, while in
            ' AutoCAD convertAsSmooth yields a smoothed surface and optimize merges coplanar
            ' faces.
            Dim s As New Surface()
            s.SetPropertiesFrom(Me)
            s._mesh = Copy()
            Return s
        End Function

        ' Only a closed (watertight) mesh becomes a solid.
        Public Function ConvertToSolid(convertAsSmooth As Boolean, optimize As Boolean) As Solid3d
            If Not _mesh.IsClosed() Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.NotApplicable, ErrorStatus), "eNotApplicable")
            ' As in ConvertToSurface, both flags are ignored and the solid receives the same faces
            ' unchanged. The only test is the closed-edge check above, so a watertight mesh with
            ' self-intersections still converts.
            Dim s As New Solid3d()
            s.SetPropertiesFrom(Me)
            s._mesh = Copy()
            Return s
        End Function

        Private Function Copy() As MeshData
            Dim m As New MeshData()
            m.Vertices.AddRange(_mesh.Vertices)
            For Each face In _mesh.Faces
                m.Faces.Add(DirectCast(face.Clone(), Integer()))
            Next
            Return m
        End Function

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            Dim seen As New HashSet(Of Long)
            For Each face In _mesh.Faces
                For i As Integer = 0 To face.Length - 1
                    Dim a As Integer = face(i), b As Integer = face((i + 1) Mod face.Length)
                    If seen.Add(CLng(Math.Min(a, b)) * 1000000000L + Math.Max(a, b)) Then segs.Add(CurveSeg.Line(_mesh.Vertices(a), _mesh.Vertices(b)))
                Next
            Next
            Return segs
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            For i As Integer = 0 To _mesh.Vertices.Count - 1
                _mesh.Vertices(i) = _mesh.Vertices(i).TransformBy(transform)
            Next
        End Sub
    End Class

    ' Faceting settings for SubDMesh.GetObjectMesh; the stand-in's meshes are already faceted, so none are kept.
    Public Class MeshFaceterData
        Public Sub New()
        End Sub
    End Class

    ' The result of SubDMesh.GetObjectMesh.
    Public Class MeshDataCollection
        Public ReadOnly Property VertexArray As New Point3dCollection()
        Public ReadOnly Property FaceArray As New Int32Collection()
    End Class

    ' Polyface and polygon meshes: their vertices are separate objects, enumerated by id.
    Public Class PolyFaceMesh
        Inherits Entity
        Implements IEnumerable

        Friend _vertexIds As New List(Of ObjectId)

        Public Sub New()
        End Sub

        ' Vertices and face records join the mesh once it is in a database, as in the host.
        Public Function AppendVertex(vertexToAppend As PolyFaceMeshVertex) As ObjectId
            Return AppendSub(vertexToAppend)
        End Function

        Public Function AppendFaceRecord(faceRecord As FaceRecord) As ObjectId
            Return AppendSub(faceRecord)
        End Function

        Private Function AppendSub(v As Entity) As ObjectId
            If _db Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eNoDatabase")
            Geo.Touch(Me)
            _vertexIds.Add(_db.AddObject(v, ObjectId))
            Return v.ObjectId
        End Function

        ' The faces of the face records (1-based vertex numbers, negative for a hidden edge, 0 for none).
        Friend Function FaceMesh() As MeshData
            Dim m As New MeshData()
            Dim subs = _vertexIds.Select(Function(id) id.Target).Where(Function(o) o IsNot Nothing AndAlso Not o._erased).ToList()
            m.Vertices.AddRange(subs.OfType(Of PolyFaceMeshVertex)().Select(Function(v) v._position))
            For Each f In subs.OfType(Of FaceRecord)()
                m.Faces.Add(f._index.Where(Function(i) i <> 0).Select(Function(i) Math.Abs(i) - 1).ToArray())
            Next
            Return m
        End Function

        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _vertexIds.Where(Function(id) Not id.IsErased).ToList().GetEnumerator()
        End Function

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Return MeshVertexSegments(_vertexIds)
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            For Each id In _vertexIds
                Dim v As Entity = TryCast(id.Target, Entity)
                If v IsNot Nothing Then v.UpgradeOpen() : v.TransformBy(transform)
            Next
        End Sub

        Friend Shared Function MeshVertexSegments(ids As List(Of ObjectId)) As List(Of CurveSeg)
            Dim pts As New List(Of Point3d)
            For Each id In ids
                Dim v As Object = id.Target
                If TypeOf v Is PolyFaceMeshVertex Then pts.Add(DirectCast(v, PolyFaceMeshVertex)._position)
                If TypeOf v Is PolygonMeshVertex Then pts.Add(DirectCast(v, PolygonMeshVertex)._position)
            Next
            Return LineSegs(pts)
        End Function
    End Class

    Public Class PolyFaceMeshVertex
        Inherits Entity

        Friend _position As Point3d

        Friend Sub New()
        End Sub

        Public Sub New(position As Point3d)
            _position = position
        End Sub

        Public Property Position As Point3d
            Get
                Return _position
            End Get
            Set(value As Point3d)
                _position = value
            End Set
        End Property
    End Class

    ' A face of a polyface mesh: four vertex numbers.
    Public Class FaceRecord
        Inherits Entity

        Friend _index As Short() = New Short(3) {}

        Public Sub New(vertexIndex1 As Short, vertexIndex2 As Short, vertexIndex3 As Short, vertexIndex4 As Short)
            _index = {vertexIndex1, vertexIndex2, vertexIndex3, vertexIndex4}
        End Sub

        Public Function GetVertexAt(faceIndex As Short) As Short
            Return _index(faceIndex)
        End Function
    End Class

    ''' <summary>
    ''' AutoCAD's PolyMeshType also has the quadratic, cubic and Bezier surface mesh kinds. Only
    ''' SimpleMesh exists here.
    ''' </summary>
    Public Enum PolyMeshType
        SimpleMesh = 0
    End Enum

    Public Class PolygonMesh
        Inherits Entity
        Implements IEnumerable

        Friend _vertexIds As New List(Of ObjectId)
        Friend _mSize As Integer
        Friend _nSize As Integer
        Friend _closed As Boolean() = {False, False}
        Friend _pending As New List(Of Point3d)

        Friend Sub New()
        End Sub

        ' An m by n grid of vertices, row by row; they join the database with the mesh.
        Public Sub New(meshType As PolyMeshType, mSize As Integer, nSize As Integer, vertices As Point3dCollection, isMClosed As Boolean, isNClosed As Boolean)
            ' The mesh type is ignored. FaceMesh always builds one flat four-sided face per grid
            ' cell, with no surface fitting such as AutoCAD applies for the non-simple types.
            If vertices.Count <> mSize * nSize Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
            _mSize = mSize : _nSize = nSize : _closed = {isMClosed, isNClosed}
            For Each p As Point3d In vertices : _pending.Add(p) : Next
        End Sub

        Friend Overrides Sub OnAddedToDatabase()
            For Each p In _pending
                _vertexIds.Add(_db.AddObject(New PolygonMeshVertex() With {._position = p}, ObjectId))
            Next
            _pending.Clear()
        End Sub

        ' One four-sided face per grid cell, closing rows and columns that are closed.
        Friend Function FaceMesh() As MeshData
            Dim m As New MeshData()
            m.Vertices.AddRange(_vertexIds.Select(Function(id) DirectCast(id.Target, PolygonMeshVertex)._position))
            For i As Integer = 0 To If(_closed(0), _mSize, _mSize - 1) - 1
                For j As Integer = 0 To If(_closed(1), _nSize, _nSize - 1) - 1
                    Dim i1 As Integer = (i + 1) Mod _mSize, j1 As Integer = (j + 1) Mod _nSize
                    m.Faces.Add({i * _nSize + j, i * _nSize + j1, i1 * _nSize + j1, i1 * _nSize + j})
                Next
            Next
            Return m
        End Function

        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _vertexIds.Where(Function(id) Not id.IsErased).ToList().GetEnumerator()
        End Function

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Return PolyFaceMesh.MeshVertexSegments(_vertexIds)
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            For Each id In _vertexIds
                Dim v As Entity = TryCast(id.Target, Entity)
                If v IsNot Nothing Then v.UpgradeOpen() : v.TransformBy(transform)
            Next
        End Sub
    End Class

    Public Class PolygonMeshVertex
        Inherits Entity

        Friend _position As Point3d

        Friend Sub New()
        End Sub

        Public Property Position As Point3d
            Get
                Return _position
            End Get
            Set(value As Point3d)
                _position = value
            End Set
        End Property
    End Class

    ' ---- Tables ----

    ' One cell's stored values (kept with the table).
    Friend Class TableCellData
        Friend Text As String = ""
        Friend FieldId As ObjectId
        Friend HasHeight As Boolean
        Friend Height As Double
        Friend HasStyle As Boolean
        Friend StyleId As ObjectId
        Friend HasAlignment As Boolean
        Friend Alignment As AttachmentPoint = AttachmentPoint.MiddleCenter
        Friend DataFormat As String = ""
        Friend CellType As TableCellType = TableCellType.TextCell
    End Class

    Public Structure TableHitTestInfo
        Friend _row, _column As Integer

        Public ReadOnly Property Row As Integer
            Get
                Return _row
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return _column
            End Get
        End Property
    End Structure

    Public Class RowsCollection
        Private ReadOnly _t As Table

        Friend Sub New(t As Table)
            _t = t
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _t._rowHeights.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(_t._rowHeights(index))
            End Get
        End Property
    End Class

    ' A table row or column as read: its height or width.
    Public Class Row
        Public ReadOnly Property Height As Double
        Friend Sub New(height As Double)
            Me.Height = height
        End Sub
    End Class

    Public Class Column
        Public ReadOnly Property Width As Double
        Friend Sub New(width As Double)
            Me.Width = width
        End Sub
    End Class

    Public Class ColumnsCollection
        Private ReadOnly _t As Table

        Friend Sub New(t As Table)
            _t = t
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _t._colWidths.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return New Column(_t._colWidths(index))
            End Get
        End Property
    End Class

    Public Class CellRange
        Private ReadOnly _t As Table
        Public ReadOnly Property TopRow As Integer
        Public ReadOnly Property LeftColumn As Integer
        Public ReadOnly Property BottomRow As Integer
        Public ReadOnly Property RightColumn As Integer

        Friend Sub New(t As Table)
            _t = t
        End Sub

        ' The cells from the top-left to the bottom-right one, as a table's sub-selection takes them.
        Public Shared Function Create(table As Table, topRow As Integer, leftColumn As Integer, bottomRow As Integer, rightColumn As Integer) As CellRange
            table.CheckCell(topRow, leftColumn)
            table.CheckCell(bottomRow, rightColumn)
            Return New CellRange(table) With {._TopRow = topRow, ._LeftColumn = leftColumn, ._BottomRow = bottomRow, ._RightColumn = rightColumn}
        End Function

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Cell
            Get
                _t.CheckCell(row, column)
                Return New Cell(_t, row, column)
            End Get
        End Property
    End Class

    ' A view of one table cell.
    Public Class Cell
        Private ReadOnly _t As Table
        Private ReadOnly _r, _c As Integer

        Friend Sub New(t As Table, row As Integer, column As Integer)
            _t = t : _r = row : _c = column
        End Sub

        Friend ReadOnly Property Data As TableCellData
            Get
                Return _t._cells(_r * _t._colWidths.Count + _c)
            End Get
        End Property

        Friend Sub Changing()
            _t.UpgradeOpen()
        End Sub

        Public Property TextString As String
            Get
                Dim f As Field = TryCast(Data.FieldId.Target, Field)
                If f IsNot Nothing AndAlso Not f.IsErased Then Return f.GetStringValue()
                Return Data.Text
            End Get
            Set(value As String)
                Changing()
                Data.Text = If(value, "")
                Data.FieldId = ObjectId.Null
            End Set
        End Property

        Public Function GetTextString(format As FormatOption) As String
            Return If(format = FormatOption.IgnoreMtextFormat, TextHelp.PlainText(TextString), TextString)
        End Function

        Public ReadOnly Property CellType As TableCellType
            Get
                Return Data.CellType
            End Get
        End Property

        Public ReadOnly Property FieldId As ObjectId
            Get
                Return Data.FieldId
            End Get
        End Property

        Public Property Alignment As AttachmentPoint?
            Get
                Return If(Data.HasAlignment, Data.Alignment, DatabaseServices.AttachmentPoint.MiddleCenter)
            End Get
            Set(value As AttachmentPoint?)
                Changing()
                Data.HasAlignment = value.HasValue
                If value.HasValue Then Data.Alignment = value.Value
            End Set
        End Property

        Public Property TextHeight As Double?
            Get
                Return If(Data.HasHeight, Data.Height, _t._textHeight)
            End Get
            Set(value As Double?)
                Changing()
                Data.HasHeight = value.HasValue
                If value.HasValue Then Data.Height = value.Value
            End Set
        End Property

        Public Property TextStyleId As ObjectId?
            Get
                Return If(Data.HasStyle, Data.StyleId, _t._textStyleId)
            End Get
            Set(value As ObjectId?)
                Changing()
                Data.HasStyle = value.HasValue
                If value.HasValue Then Data.StyleId = value.Value
            End Set
        End Property

        ' Where the cell's text is anchored, by its alignment, inside the cell margins.
        Public ReadOnly Property AttachmentPoint As Point3d
            Get
                Dim box As Point3d() = _t.CellBox(_r, _c)
                Dim al As DatabaseServices.AttachmentPoint = Alignment.Value
                Dim k As Integer = CInt(If(al = DatabaseServices.AttachmentPoint.TopMid, DatabaseServices.AttachmentPoint.TopCenter, al)) - 1
                Dim m As Double = _t._margin
                Dim x As Vector3d = box(0).GetVectorTo(box(1)), y As Vector3d = box(0).GetVectorTo(box(3))
                Dim fx As Double = (k Mod 3) / 2.0, fy As Double = 1 - (k \ 3) / 2.0
                Dim ux As Vector3d = x.GetNormal(), uy As Vector3d = y.GetNormal()
                Return box(0).Add(ux.MultiplyBy(m + fx * (x.Length - 2 * m))).Add(uy.MultiplyBy(m + fy * (y.Length - 2 * m)))
            End Get
        End Property

        Public ReadOnly Property Contents As CellContentsCollection
            Get
                Return New CellContentsCollection(Me)
            End Get
        End Property
    End Class

    Public Class CellContentsCollection
        Private ReadOnly _cell As Cell

        Friend Sub New(c As Cell)
            _cell = c
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As CellContent
            Get
                ' AutoCAD cells can hold several contents, such as text and blocks. Here each cell
                ' has exactly one text content, so any index other than 0 throws eInvalidIndex.
                If index <> 0 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
                Return New CellContent(_cell)
            End Get
        End Property
    End Class

    Public Class CellContent
        Private ReadOnly _cell As Cell

        Friend Sub New(c As Cell)
            _cell = c
        End Sub

        Public Property DataFormat As String
            Get
                Return _cell.Data.DataFormat
            End Get
            Set(value As String)
                _cell.Changing()
                _cell.Data.DataFormat = If(value, "")
            End Set
        End Property

        ' The value replaces the cell's content, field included.
        Public Sub SetValue(value As Object, parseOption As ParseOption)
            _cell.Changing()
            ' The value is stored only as invariant-culture text. A number set here reads back as
            ' a string such as "2.5", and DataFormat is never applied to it, whereas AutoCAD keeps
            ' the typed value and formats it for display.
            _cell.Data.Text = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
            _cell.Data.FieldId = ObjectId.Null
            ' Only SetDefaultFormat has an effect, and it clears the format. Every other parse
            ' option leaves DataFormat as it was, with no parsing of the value.
            If parseOption = ParseOption.SetDefaultFormat Then _cell.Data.DataFormat = ""
        End Sub
    End Class

    ' A table: rows and columns of text cells drawn from its insertion point (top left) down and to the right.
    Public Class Table
        Inherits BlockReference

        Friend _rowHeights As New List(Of Double)
        Friend _colWidths As New List(Of Double)
        Friend _cells As New List(Of TableCellData)
        Friend _direction As Vector3d = Vector3d.XAxis
        Friend _textHeight As Double = 0.18
        Friend _textStyleId As ObjectId
        Friend _margin As Double = 0.06
        Friend _dataLink As String = ""

        Public Sub New()
            MyBase.New(Point3d.Origin, ObjectId.Null)
        End Sub

        ' The cells picked inside the table (none until set).
        Public ReadOnly Property SubSelection As CellRange

        Public ReadOnly Property HasSubSelection As Boolean
            Get
                Return SubSelection IsNot Nothing
            End Get
        End Property

        Public Sub SetSubSelection(range As CellRange)
            _SubSelection = range
        End Sub

        Friend Sub CheckCell(row As Integer, column As Integer)
            If row < 0 OrElse row >= _rowHeights.Count OrElse column < 0 OrElse column >= _colWidths.Count Then
                Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
            End If
        End Sub

        Friend Sub SetSize(rows As Integer, columns As Integer, rowHeight As Double, columnWidth As Double)
            _rowHeights = Enumerable.Repeat(rowHeight, rows).ToList()
            _colWidths = Enumerable.Repeat(columnWidth, columns).ToList()
            _cells = New List(Of TableCellData)
            For i As Integer = 1 To rows * columns
                _cells.Add(New TableCellData())
            Next
        End Sub

        ' Empty cells; rows and columns as high and wide as the first ones were (else text-height based).
        Public Sub SetSize(rows As Integer, columns As Integer)
            SetSize(rows, columns, If(_rowHeights.Count > 0, _rowHeights(0), _textHeight + 2 * _margin), If(_colWidths.Count > 0, _colWidths(0), 10 * _textHeight))
        End Sub

        Public Sub SetRowHeight(height As Double)
            _rowHeights = Enumerable.Repeat(height, _rowHeights.Count).ToList()
        End Sub

        Public Sub SetColumnWidth(width As Double)
            _colWidths = Enumerable.Repeat(width, _colWidths.Count).ToList()
        End Sub

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return New RowsCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Columns As ColumnsCollection
            Get
                Return New ColumnsCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Cells As CellRange
            Get
                Return New CellRange(Me)
            End Get
        End Property

        Private ReadOnly Property Down As Vector3d
            Get
                Return Vector3d.ZAxis.CrossProduct(_direction).GetNormal().Negate()
            End Get
        End Property

        ' Corners of a cell: lower left, lower right, upper right, upper left.
        Friend Function CellBox(row As Integer, column As Integer) As Point3d()
            Dim x0 As Double = _colWidths.Take(column).Sum(), y0 As Double = _rowHeights.Take(row).Sum()
            Dim ux As Vector3d = _direction.GetNormal(), dn As Vector3d = Down
            Dim ul As Point3d = Position.Add(ux.MultiplyBy(x0)).Add(dn.MultiplyBy(y0))
            Dim w As Vector3d = ux.MultiplyBy(_colWidths(column)), h As Vector3d = dn.MultiplyBy(_rowHeights(row))
            Return {ul.Add(h), ul.Add(h).Add(w), ul.Add(w), ul}
        End Function

        ' The cell under a point (row and column -1 when outside).
        Public Function HitTest(pt As Point3d, viewVector As Vector3d) As TableHitTestInfo
            Dim v As Vector3d = Position.GetVectorTo(pt)
            Dim x As Double = v.DotProduct(_direction.GetNormal()), y As Double = v.DotProduct(Down)
            Dim info As New TableHitTestInfo With {._row = -1, ._column = -1}
            Dim acc As Double = 0
            For c As Integer = 0 To _colWidths.Count - 1
                If x >= acc AndAlso x <= acc + _colWidths(c) Then info._column = c : Exit For
                acc += _colWidths(c)
            Next
            acc = 0
            For r As Integer = 0 To _rowHeights.Count - 1
                If y >= acc AndAlso y <= acc + _rowHeights(r) Then info._row = r : Exit For
                acc += _rowHeights(r)
            Next
            Return info
        End Function

        Public Sub RemoveDataLink()
            _dataLink = ""
        End Sub

        ' Rebuilds the table's anonymous block: one MText per cell with text, and the grid lines.
        Public Sub RecomputeTableBlock(forceUpdate As Boolean)
            Dim db As Database = Database
            If db Is Nothing Then Return
            Dim tx As Transaction = db.TransactionManager.TopTransaction
            Dim bt As BlockTable = TryCast(db.BlockTableId.Target, BlockTable)
            Dim btr As BlockTableRecord = TryCast(BlockTableRecord.Target, BlockTableRecord)
            ' The cells' MText objects are kept (in cell order) and given their new text, as the host keeps them.
            Dim kept As New Queue(Of MText)
            If btr Is Nothing OrElse btr.IsErased Then
                btr = New BlockTableRecord()
                btr.Name = "*T"
                bt.UpgradeOpen()
                bt.Add(btr)
                If tx IsNot Nothing Then tx.AddNewlyCreatedDBObject(btr, True)
                UpgradeOpen()
                BlockTableRecord = btr.ObjectId
            Else
                btr.UpgradeOpen()
                For Each id As ObjectId In btr
                    Dim e As DBObject = id.Target
                    If TypeOf e Is MText AndAlso Not e.IsErased Then
                        kept.Enqueue(DirectCast(e, MText))
                    ElseIf e IsNot Nothing AndAlso Not e.IsErased Then
                        e.UpgradeOpen()
                        e.Erase()
                    End If
                Next
            End If
            ' The block is drawn relative to the table's insertion point.
            Dim toBlock As Matrix3d = Matrix3d.Displacement(Position.GetVectorTo(Point3d.Origin))
            For r As Integer = 0 To _rowHeights.Count - 1
                For c As Integer = 0 To _colWidths.Count - 1
                    Dim cell As New Cell(Me, r, c)
                    Dim box As Point3d() = CellBox(r, c)
                    For Each edge In {New Point3d() {box(3), box(2)}, New Point3d() {box(0), box(3)}}
                        Dim ln As New Line(edge(0).TransformBy(toBlock), edge(1).TransformBy(toBlock))
                        ln.SetPropertiesFrom(Me)
                        btr.AppendEntity(ln)
                        If tx IsNot Nothing Then tx.AddNewlyCreatedDBObject(ln, True)
                    Next
                    Dim text As String = cell.TextString
                    If text = "" Then Continue For
                    Dim m As MText = If(kept.Count > 0, kept.Dequeue(), New MText())
                    m.UpgradeOpen()
                    m.SetPropertiesFrom(Me)
                    m._contents = text
                    m._attachment = cell.Alignment.Value
                    m._location = cell.AttachmentPoint.TransformBy(toBlock)
                    m._textHeight = cell.TextHeight.Value
                    m._styleId = cell.TextStyleId.Value
                    m._direction = _direction.GetNormal()
                    m._width = _colWidths(c) - 2 * _margin
                    If Not m.ObjectId.IsNull Then Continue For
                    btr.AppendEntity(m)
                    If tx IsNot Nothing Then tx.AddNewlyCreatedDBObject(m, True)
                Next
            Next
            For Each m In kept
                m.UpgradeOpen()
                m.Erase()
            Next
        End Sub

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim e As New Extents3d()
                e.AddPoint(Position)
                If _rowHeights.Count > 0 AndAlso _colWidths.Count > 0 Then
                    For Each p In CellBox(_rowHeights.Count - 1, _colWidths.Count - 1)
                        e.AddPoint(p)
                    Next
                    e.AddPoint(CellBox(0, _colWidths.Count - 1)(2))
                    e.AddPoint(CellBox(_rowHeights.Count - 1, 0)(0))
                End If
                Return e
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim f As Double = transform.ScaleFactor
            MyBase.TransformBy(transform)
            _direction = _direction.TransformBy(transform).GetNormal()
            For i As Integer = 0 To _rowHeights.Count - 1
                _rowHeights(i) *= f
            Next
            For i As Integer = 0 To _colWidths.Count - 1
                _colWidths(i) *= f
            Next
            _textHeight *= f
            For Each c As TableCellData In _cells
                c.Height *= f
            Next
            _margin *= f
        End Sub
    End Class

    ' An array insert: a block reference repeated in rows and columns.
    Public Class MInsertBlock
        Inherits BlockReference

        Friend _rows As Integer = 1
        Friend _columns As Integer = 1
        Friend _rowSpacing As Double
        Friend _columnSpacing As Double

        Friend Sub New()
            MyBase.New(Point3d.Origin, ObjectId.Null)
        End Sub

        Public Sub New(position As Point3d, blockTableRecord As ObjectId, columns As Integer, rows As Integer, columnSpacing As Double, rowSpacing As Double)
            MyBase.New(position, blockTableRecord)
            _columns = columns : _rows = rows : _columnSpacing = columnSpacing : _rowSpacing = rowSpacing
        End Sub

        Public ReadOnly Property Rows As Integer
            Get
                Return _rows
            End Get
        End Property

        Public ReadOnly Property Columns As Integer
            Get
                Return _columns
            End Get
        End Property

        Public Property RowSpacing As Double
            Get
                Return _rowSpacing
            End Get
            Set(value As Double)
                _rowSpacing = value
            End Set
        End Property

        Public Property ColumnSpacing As Double
            Get
                Return _columnSpacing
            End Get
            Set(value As Double)
                _columnSpacing = value
            End Set
        End Property
    End Class

End Namespace
