' The CAD host stand-in: blocks, block references and attributes, dictionaries, result buffers and small id/enum types.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable

        Friend _entities As New List(Of ObjectId)
        Friend _origin As Point3d
        Friend _comments As String = ""
        Friend _layoutId As ObjectId
        Friend _drawOrderTableId As ObjectId
        Friend _pathName As String = ""
        Friend _isOverlay As Boolean
        Friend _previewIcon As Drawing.Bitmap

        Public Sub New()
        End Sub

        Public Shared ReadOnly Property ModelSpace As String
            Get
                Return "*Model_Space"
            End Get
        End Property

        Public Function AppendEntity(entity As Entity) As ObjectId
            If _db Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eNoDatabase")
            If entity._db IsNot Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eAlreadyInDb")
            Geo.Touch(Me)
            Dim id = _db.AddObject(entity, ObjectId)
            _entities.Add(id)
            Return id
        End Function

        ' The entities that are not erased, in order.
        Friend Function Entities() As List(Of Entity)
            Return _entities.Select(Function(id) TryCast(id.Target, Entity)).Where(Function(e) e IsNot Nothing AndAlso Not e._erased).ToList()
        End Function

        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _entities.Where(Function(id) Not id.IsErased).ToList().GetEnumerator()
        End Function

        ' The entities, erased ones included.
        Public ReadOnly Property IncludingErased As IEnumerable
            Get
                Return _entities.ToList()
            End Get
        End Property

        ''' <summary>
        ''' Both arguments are ignored, and the result holds only live references whose own block is
        ''' this record, in handle order. In AutoCAD, passing False for directOnly also takes in
        ''' indirect references reached through other blocks.
        ''' </summary>
        Public Function GetBlockReferenceIds(directOnly As Boolean, forceValidity As Boolean) As ObjectIdCollection
            Dim c As New ObjectIdCollection()
            If _db Is Nothing Then Return c
            For Each o In _db.Objects.Values.OrderBy(Function(x) x._handle)
                Dim br = TryCast(o, BlockReference)
                If br IsNot Nothing AndAlso Not br._erased AndAlso br._blockId = ObjectId Then c.Add(br.ObjectId)
            Next
            Return c
        End Function

        Public Property Comments As String
            Get
                Return _comments
            End Get
            Set(value As String)
                _comments = If(value, "")
            End Set
        End Property

        ' The base point: the block's point that lands on an insert's position.
        Public Property Origin As Point3d
            Get
                Return _origin
            End Get
            Set(value As Point3d)
                _origin = value
            End Set
        End Property

        Public ReadOnly Property DrawOrderTableId As ObjectId
            Get
                If (_drawOrderTableId.IsNull OrElse _drawOrderTableId.IsErased) AndAlso _db IsNot Nothing Then
                    Dim t As New DrawOrderTable()
                    Geo.Touch(Me)
                    _drawOrderTableId = _db.AddObject(t, ObjectId)
                End If
                Return _drawOrderTableId
            End Get
        End Property

        ' Dynamic: the definition holds the host's dynamic-block data in its extension dictionary.
        Public ReadOnly Property IsDynamicBlock As Boolean
            Get
                Dim ext = TryCast(_extDictId.Target, DBDictionary)
                Return ext IsNot Nothing AndAlso Not ext._erased AndAlso ext.Contains("ACAD_ENHANCEDBLOCK")
            End Get
        End Property

        Public ReadOnly Property HasAttributeDefinitions As Boolean
            Get
                Return Entities().Any(Function(e) TypeOf e Is AttributeDefinition)
            End Get
        End Property

        Public ReadOnly Property HasPreviewIcon As Boolean
            Get
                Return _previewIcon IsNot Nothing
            End Get
        End Property

        Public Property PreviewIcon As Drawing.Bitmap
            Get
                Return _previewIcon
            End Get
            Set(value As Drawing.Bitmap)
                _previewIcon = If(value Is Nothing, Nothing, New Drawing.Bitmap(value))
            End Set
        End Property

        Public ReadOnly Property IsLayout As Boolean
            Get
                Return _name.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase) OrElse _name.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Public ReadOnly Property IsAnonymous As Boolean
            Get
                Return _name.StartsWith("*") AndAlso Not IsLayout
            End Get
        End Property

        Public ReadOnly Property IsFromExternalReference As Boolean
            Get
                Return _pathName <> ""
            End Get
        End Property

        Public ReadOnly Property IsFromOverlayReference As Boolean
            Get
                Return _pathName <> "" AndAlso _isOverlay
            End Get
        End Property

        Public Property PathName As String
            Get
                Return _pathName
            End Get
            Set(value As String)
                _pathName = If(value, "")
            End Set
        End Property

        Public ReadOnly Property LayoutId As ObjectId
            Get
                Return _layoutId
            End Get
        End Property

        Public Overrides Sub [Erase]()
            MyBase.Erase()
            For Each e In Entities()
                Geo.Touch(e)
                e.Erase()
            Next
        End Sub
    End Class

    Public Class AttributeCollection
        Implements IEnumerable
        Private ReadOnly _ref As BlockReference

        Friend Sub New(ref As BlockReference)
            _ref = ref
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Ids().Count
            End Get
        End Property

        Private Function Ids() As List(Of ObjectId)
            Return _ref._attributes.Where(Function(id) Not id.IsErased).ToList()
        End Function

        Public Function AppendAttribute(att As AttributeReference) As ObjectId
            If _ref._db Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eNoDatabase")
            Geo.Touch(_ref)
            Dim id = _ref._db.AddObject(att, _ref.ObjectId)
            _ref._attributes.Add(id)
            Return id
        End Function

        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Ids().GetEnumerator()
        End Function
    End Class

    Public Class BlockReference
        Inherits Entity
        Friend _position As Point3d
        Friend _blockId As ObjectId
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _rotation As Double
        Friend _scale As Scale3d = New Scale3d(1, 1, 1)
        Friend _attributes As New List(Of ObjectId)

        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            _position = position
            _blockId = blockTableRecord
        End Sub

        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property

        Public Property BlockTableRecord As ObjectId
            Get
                Return _blockId
            End Get
            Set(value As ObjectId)
                _blockId = value
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Dim b = TryCast(_blockId.Target, BlockTableRecord)
                Return If(b Is Nothing, "", b.Name)
            End Get
        End Property

        Public ReadOnly Property IsDynamicBlock As Boolean
            Get
                Dim b = TryCast(_blockId.Target, BlockTableRecord)
                Return b IsNot Nothing AndAlso b.IsDynamicBlock
            End Get
        End Property

        ''' <summary>
        ''' This stub always gives the same id as BlockTableRecord. In AutoCAD, a dynamic reference
        ''' drawn through an anonymous block gives its original dynamic definition here, which can
        ''' differ from BlockTableRecord.
        ''' </summary>
        Public ReadOnly Property DynamicBlockTableRecord As ObjectId
            Get
                Return _blockId
            End Get
        End Property

        ' Points the reference at a new static block: a copy of its dynamic block's entities.
        Public Sub ConvertToStaticBlock(newBlockName As String)
            If Not IsDynamicBlock Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eNotApplicable")
            Dim src = DirectCast(_blockId.Target, BlockTableRecord)
            Dim rec As New BlockTableRecord With {.Name = newBlockName}
            rec._origin = src._origin
            DirectCast(_db.BlockTableId.Target, BlockTable).Add(rec)
            Dim dyn = DynamicBlockReferencePropertyCollection
            For Each e In src.Entities().Where(Function(x) dyn.All(Function(p) p.Shows(x.Handle.Value.ToString("X"))))
                rec.AppendEntity(DirectCast(e.Clone(), Entity))
            Next
            Geo.Touch(Me)
            _blockId = rec.ObjectId
        End Sub

        ' The state each visibility parameter of the dynamic block shows here (by parameter name).
        Friend _dynValues As New Dictionary(Of String, String)

        ' The dynamic block's visibility parameters, as this reference shows them.
        Public ReadOnly Property DynamicBlockReferencePropertyCollection As DynamicBlockReferencePropertyCollection
            Get
                ' Only entries read from the definition's ACAD_ENHANCEDBLOCK dictionary show up
                ' here, so every property has a fixed list of named states. AutoCAD lists every
                ' dynamic property of the reference, such as distances, angles and flips, not only
                ' visibility-style ones.
                Dim c As New DynamicBlockReferencePropertyCollection()
                If Not IsDynamicBlock Then Return c
                Dim ext = DirectCast(DirectCast(_blockId.Target, BlockTableRecord)._extDictId.Target, DBDictionary)
                For Each p As DBDictionaryEntry In DirectCast(ext.Lookup("ACAD_ENHANCEDBLOCK").Target, DBDictionary)
                    If TypeOf p.Value.Target Is DBDictionary Then c.Add(New DynamicBlockReferenceProperty(Me, p.Key, DirectCast(p.Value.Target, DBDictionary)))
                Next
                Return c
            End Get
        End Property

        Public Property Position As Point3d
            Get
                Return _position
            End Get
            Set(value As Point3d)
                _position = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return _normal
            End Get
            Set(value As Vector3d)
                _normal = value.GetNormal()
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return _rotation
            End Get
            Set(value As Double)
                _rotation = value
            End Set
        End Property

        Public Property ScaleFactors As Scale3d
            Get
                Return _scale
            End Get
            Set(value As Scale3d)
                _scale = value
            End Set
        End Property

        ' From the block's coordinates to the world.
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Dim ox = Geo.OcsX(_normal), oy = Geo.OcsY(_normal)
                Dim c = Math.Cos(_rotation), s = Math.Sin(_rotation)
                Dim x = (ox * c + oy * s) * _scale.X
                Dim y = (oy * c - ox * s) * _scale.Y
                Dim z = _normal.GetNormal() * _scale.Z
                Dim b = TryCast(_blockId.Target, BlockTableRecord)
                Dim o = If(b Is Nothing, Point3d.Origin, b._origin)
                Return Matrix3d.Multiply(Matrix3d.AlignCoordinateSystem(_position, x, y, z), Matrix3d.Displacement(o.GetVectorTo(Point3d.Origin)))
            End Get
        End Property

        Friend Function BlockEntities() As List(Of Entity)
            Dim b = TryCast(_blockId.Target, BlockTableRecord)
            If b Is Nothing OrElse Nesting > 16 Then Return New List(Of Entity)
            Return b.Entities()
        End Function

        <ThreadStatic> Private Shared Nesting As Integer

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            Dim m = BlockTransform
            Nesting += 1
            Try
                For Each e In BlockEntities()
                    If TypeOf e Is AttributeDefinition Then Continue For
                    For Each s In e.GetSegments()
                        segs.Add(s.Transformed(m))
                    Next
                Next
            Finally
                Nesting -= 1
            End Try
            Return segs
        End Function

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim ext As New Extents3d()
                Dim m = BlockTransform
                Nesting += 1
                Try
                    For Each e In BlockEntities()
                        If TypeOf e Is AttributeDefinition Then Continue For
                        Dim x As Extents3d
                        Try
                            x = e.GeometricExtents
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Continue For
                        End Try
                        For Each px In {x.MinPoint.X, x.MaxPoint.X}
                            For Each py In {x.MinPoint.Y, x.MaxPoint.Y}
                                For Each pz In {x.MinPoint.Z, x.MaxPoint.Z}
                                    ext.AddPoint(New Point3d(px, py, pz).TransformBy(m))
                                Next
                            Next
                        Next
                    Next
                Finally
                    Nesting -= 1
                End Try
                For Each id In _attributes
                    Dim a = TryCast(id.Target, AttributeReference)
                    If a Is Nothing OrElse a._erased Then Continue For
                    Try
                        ext.AddExtents(a.GeometricExtents)
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                Next
                If Not ext.IsSet Then ext.AddPoint(_position)
                Return ext
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim ox = Geo.OcsX(_normal), oy = Geo.OcsY(_normal)
            Dim c = Math.Cos(_rotation), s = Math.Sin(_rotation)
            Dim xv = ((ox * c + oy * s) * _scale.X).TransformBy(transform)
            Dim yv = ((oy * c - ox * s) * _scale.Y).TransformBy(transform)
            Dim zv = (_normal.GetNormal() * _scale.Z).TransformBy(transform)
            _position = _position.TransformBy(transform)
            Dim n = zv.GetNormal()
            If _scale.Z < 0 Then n = -n
            _normal = n
            Dim nx = Geo.OcsX(n), ny = Geo.OcsY(n)
            _rotation = Geo2.Norm(Math.Atan2(xv.DotProduct(ny), xv.DotProduct(nx)))
            Dim sy = yv.Length * If(yv.DotProduct(n.CrossProduct(xv)) < 0, -1, 1)
            _scale = New Scale3d(xv.Length * Math.Sign(If(_scale.X = 0, 1, _scale.X)), sy * Math.Sign(If(_scale.X = 0, 1, _scale.X)), zv.Length * Math.Sign(If(_scale.Z = 0, 1, _scale.Z)))
            For Each id In _attributes
                Dim a = TryCast(id.Target, Entity)
                If a Is Nothing Then Continue For
                Geo.Touch(a)
                a.TransformBy(transform)
            Next
        End Sub

        Public Overrides Sub Explode(entitySet As DBObjectCollection)
            Dim m = BlockTransform
            For Each e In BlockEntities()
                Dim c = DirectCast(e.Clone(), Entity)
                c.TransformBy(m)
                If c._layer = "0" Then c._layer = _layer
                entitySet.Add(c)
            Next
        End Sub

        Public Overrides Sub [Erase]()
            MyBase.Erase()
            For Each id In _attributes
                Dim a = id.Target
                If a IsNot Nothing Then Geo.Touch(a) : a._erased = True
            Next
        End Sub

        Public Overrides Function Clone() As Object
            Dim c = DirectCast(MyBase.Clone(), BlockReference)
            c._attributes = New List(Of ObjectId)
            Return c
        End Function

        Friend Overrides Function ListLines() As List(Of String)
            Return New List(Of String) From {"Block name: """ & Name & """", "at point, " & _position.ToString(), "X scale factor: " & Geo2.Num(_scale.X), "Y scale factor: " & Geo2.Num(_scale.Y), "rotation angle: " & Geo2.Num(_rotation * 180 / Math.PI)}
        End Function
    End Class

    ' A visibility parameter of a dynamic block as a reference shows it. In the definition's ACAD_ENHANCEDBLOCK
    ' dictionary each parameter is a dictionary of its states, each state a dictionary keyed by the hex handles of the
    ' entities it shows; an entity no state lists always shows.
    Public Class DynamicBlockReferenceProperty
        Private ReadOnly _ref As BlockReference
        Private ReadOnly _states As DBDictionary

        Friend Sub New(ref As BlockReference, name As String, states As DBDictionary)
            _ref = ref : PropertyName = name : _states = states
        End Sub

        Public ReadOnly Property PropertyName As String

        Public Function GetAllowedValues() As Object()
            Return _states.Cast(Of DBDictionaryEntry).Select(Function(s) CObj(s.Key)).ToArray()
        End Function

        ' The state shown: the one set, else the first.
        Public Property Value As Object
            Get
                Dim v As String = Nothing
                Return If(_ref._dynValues.TryGetValue(PropertyName, v), v, GetAllowedValues().FirstOrDefault())
            End Get
            Set(value As Object)
                If Not GetAllowedValues().Contains(CStr(value)) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eInvalidInput")
                Geo.Touch(_ref)
                _ref._dynValues(PropertyName) = CStr(value)
            End Set
        End Property

        Friend Function Shows(handle As String) As Boolean
            Dim hit = _states.Cast(Of DBDictionaryEntry).Where(Function(s) DirectCast(s.Value.Target, DBDictionary).Contains(handle)).Select(Function(s) s.Key).ToList()
            Return hit.Count = 0 OrElse hit.Contains(CStr(Value))
        End Function
    End Class

    Public Class DynamicBlockReferencePropertyCollection
        Inherits List(Of DynamicBlockReferenceProperty)
    End Class

    Public Class AttributeDefinition
        Inherits DBText
        Friend _tag As String = ""
        Friend _prompt As String = ""

        Public Sub New()
        End Sub

        Public Property Tag As String
            Get
                Return _tag
            End Get
            Set(value As String)
                _tag = If(value, "").ToUpperInvariant()
            End Set
        End Property

        Public Property Prompt As String
            Get
                Return _prompt
            End Get
            Set(value As String)
                _prompt = If(value, "")
            End Set
        End Property
    End Class

    Public Class AttributeReference
        Inherits DBText
        Friend _tag As String = ""
        Friend _isMText As Boolean
        Friend _mtextWidth As Double

        Public Sub New()
        End Sub

        ' Takes the definition's tag, text and look, placed by the insert's transform.
        Public Sub SetAttributeFromBlock(attdef As AttributeDefinition, blockTransform As Matrix3d)
            SetPropertiesFrom(attdef)
            Dim seen As New Dictionary(Of Object, Object)(RefComparer.Instance)
            For Each f In DbStore.KeptFields(GetType(DBText)).Where(Function(x) x.DeclaringType Is GetType(DBText))
                f.SetValue(Me, DbStore.CopyValue(f.GetValue(attdef), seen))
            Next
            _tag = attdef._tag
            TransformBy(blockTransform)
        End Sub

        Public Property Tag As String
            Get
                Return _tag
            End Get
            Set(value As String)
                _tag = If(value, "").ToUpperInvariant()
            End Set
        End Property

        Public ReadOnly Property IsMTextAttribute As Boolean
            Get
                Return _isMText
            End Get
        End Property

        ' The attribute's text as an MText (not in any database).
        Public Property MTextAttribute As MText
            Get
                Dim m As New MText()
                m._contents = _text
                m._location = _position
                m._textHeight = _height
                m._normal = _normal
                m._width = _mtextWidth
                m._styleId = _styleId
                m._direction = New Vector3d(Math.Cos(_rotation), Math.Sin(_rotation), 0)
                Return m
            End Get
            Set(value As MText)
                _isMText = value IsNot Nothing
                If value Is Nothing Then Return
                ' Only the contents, location, height and width are taken from the given MText;
                ' its direction, normal and style are ignored. In AutoCAD, the MText's placement
                ' and look carry over as a whole.
                _text = value._contents
                _position = value._location
                _height = value._textHeight
                _mtextWidth = value._width
            End Set
        End Property
    End Class

    ' A dictionary entry in its owner's order.
    Friend Class DictItem
        Friend Key As String
        Friend Id As ObjectId
    End Class

    Public Structure DBDictionaryEntry
        Private ReadOnly _key As String
        Private ReadOnly _value As ObjectId

        Friend Sub New(key As String, value As ObjectId)
            _key = key : _value = value
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return _key
            End Get
        End Property

        Public ReadOnly Property Value As ObjectId
            Get
                Return _value
            End Get
        End Property

        Public Shared Widening Operator CType(e As DBDictionaryEntry) As DictionaryEntry
            Return New DictionaryEntry(e.Key, e.Value)
        End Operator
    End Structure

    Public Class DbDictionaryEnumerator
        Implements IEnumerator
        Private ReadOnly _items As List(Of DBDictionaryEntry)
        Private _pos As Integer = -1

        Friend Sub New(items As List(Of DBDictionaryEntry))
            _items = items
        End Sub

        Public ReadOnly Property Current As DBDictionaryEntry
            Get
                Return _items(_pos)
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            _pos += 1
            Return _pos < _items.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _pos = -1
        End Sub
    End Class

    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable
        Friend Entries As New List(Of DictItem)

        Public Sub New()
        End Sub

        Private Function Live() As List(Of DictItem)
            Return Entries.Where(Function(e) Not e.Id.IsErased AndAlso e.Id.Target IsNot Nothing).ToList()
        End Function

        ' The id under that key, or Null.
        Friend Function Lookup(key As String) As ObjectId
            For Each e In Live()
                If String.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase) Then Return e.Id
            Next
            Return ObjectId.Null
        End Function

        Friend Sub Remove(key As String)
            Geo.Touch(Me)
            Entries.RemoveAll(Function(e) String.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase))
        End Sub

        Public Function Contains(searchKey As String) As Boolean
            Return Not Lookup(searchKey).IsNull
        End Function

        Public Function GetAt(entryName As String) As ObjectId
            Dim id = Lookup(entryName)
            If id.IsNull Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.KeyNotFound, ErrorStatus), "eKeyNotFound")
            Return id
        End Function

        Default Public ReadOnly Property Item(entryName As String) As ObjectId
            Get
                Return GetAt(entryName)
            End Get
        End Property

        ' Puts the object under the key (adding it to the database if it isn't yet); an object already there is erased.
        Public Function SetAt(searchKey As String, newValue As DBObject) As ObjectId
            If _db Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eNoDatabase")
            Geo.Touch(Me)
            ' The key "*" names an anonymous entry "*A<n>" with the first free number.
            If searchKey = "*" Then searchKey = "*A" & Enumerable.Range(1, Entries.Count + 1).First(Function(n) Lookup("*A" & n).IsNull)
            Dim old = Lookup(searchKey)
            If Not old.IsNull AndAlso old.Target IsNot newValue Then
                Dim o = old.Target
                Geo.Touch(o)
                o.Erase()
            End If
            Entries.RemoveAll(Function(e) String.Equals(e.Key, searchKey, StringComparison.OrdinalIgnoreCase))
            Dim id As ObjectId
            If newValue._db Is Nothing Then
                id = _db.AddObject(newValue, ObjectId)
            Else
                Geo.Touch(newValue)
                newValue._ownerId = ObjectId
                id = newValue.ObjectId
            End If
            Entries.Add(New DictItem With {.Key = searchKey, .Id = id})
            Return id
        End Function

        ' Typed entries for For Each; each also widens to a DictionaryEntry (key, ObjectId).
        Public Function GetEnumerator() As DbDictionaryEnumerator
            Return New DbDictionaryEnumerator(Live().Select(Function(e) New DBDictionaryEntry(e.Key, e.Id)).ToList())
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Overrides Sub [Erase]()
            MyBase.Erase()
            For Each e In Live()
                Dim o = e.Id.Target
                Geo.Touch(o)
                o.Erase()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Only the operator code (-4) and the entity-type code (0) are named here. AutoCAD's DxfCode
    ''' names most group codes, so any other code must be passed as a plain number to TypedValue.
    ''' </summary>
    Public Enum DxfCode
        [Operator] = -4
        Start = 0
    End Enum

    Public Structure TypedValue
        Private ReadOnly _typeCode As Short
        Private ReadOnly _value As Object

        Public Sub New(typeCode As Integer, value As Object)
            _typeCode = CShort(typeCode)
            _value = value
        End Sub

        Public ReadOnly Property TypeCode As Short
            Get
                Return _typeCode
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                Return _value
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return "(" & _typeCode & "," & Convert.ToString(_value, Globalization.CultureInfo.InvariantCulture) & ")"
        End Function
    End Structure

    Public Class ResultBuffer
        Inherits DisposableWrapper
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of TypedValue)

        Public Sub New()
        End Sub

        Public Sub New(ParamArray values As TypedValue())
            If values IsNot Nothing Then Items.AddRange(values)
        End Sub

        Public Sub Add(value As TypedValue)
            Items.Add(value)
        End Sub

        Public Function AsArray() As TypedValue()
            Return Items.ToArray()
        End Function

        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' Only Null and Face exist here. AutoCAD also has Edge and Vertex kinds, among others.
    ''' </summary>
    Public Enum SubentityType
        Null = 0
        Face = 1
    End Enum

    Public Structure SubentityId
        Private ReadOnly _type As SubentityType
        Private ReadOnly _index As IntPtr

        Public Sub New(type As SubentityType, index As IntPtr)
            _type = type : _index = index
        End Sub

        Friend ReadOnly Property Type As SubentityType
            Get
                Return _type
            End Get
        End Property

        Friend ReadOnly Property IndexPtr As IntPtr
            Get
                Return _index
            End Get
        End Property
    End Structure

    ' The ids from the outermost container down to the entity itself.
    Public Class FullSubentityPath
        Private ReadOnly _ids As ObjectId()
        Private ReadOnly _sub As SubentityId

        ''' <summary>
        ''' This constructor is Friend, so callers outside the stub cannot build a path, unlike
        ''' AutoCAD, where the constructor is public. A null id array becomes an empty one.
        ''' </summary>
        Friend Sub New(objectIds As ObjectId(), subentId As SubentityId)
            _ids = If(objectIds, New ObjectId() {})
            _sub = subentId
        End Sub

        Public Function GetObjectIds() As ObjectId()
            Return DirectCast(_ids.Clone(), ObjectId())
        End Function
    End Class

    ''' <summary>
    ''' Only union is defined here. AutoCAD also has intersect (1) and subtract (2).
    ''' </summary>
    Public Enum BooleanOperationType
        BoolUnite = 0
    End Enum

    ''' <summary>
    ''' Only the polygon kind exists here. AutoCAD also has a rectangle boundary.
    ''' </summary>
    Public Enum ClipBoundaryType
        Poly = 2
    End Enum

    ''' <summary>
    ''' Only Ignore and Replace exist here. AutoCAD also has NotApplicable and the name-mangling
    ''' options.
    ''' </summary>
    Public Enum DuplicateRecordCloning
        Ignore = 1
        Replace = 2
    End Enum

    ' The ids of a WblockCloneObjects run (the stand-in keeps none).
    Public Class IdMapping
        Inherits DisposableWrapper
        Public Sub New()
        End Sub
    End Class

End Namespace
