' The CAD host stand-in: symbol tables and their records, SymbolUtilityServices and the layer state manager.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' Symbol tables keep their records' ids in a list and find a record by a case-insensitive
    ''' name, skipping erased ones; Add, Has and the indexer all go through that lookup. Layers and
    ''' linetypes are tied to entities and layers by name, so renaming a record rewrites those names
    ''' across the database. Layer states are per-layer copies of the layer fields, kept on the
    ''' database and written back one field at a time under a mask.
    ''' </summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable

        Friend _records As New List(Of ObjectId)

        Friend Sub New()
        End Sub

        ' The record of that name (not erased), or Nothing.
        Friend Function Lookup(name As String) As SymbolTableRecord
            If name Is Nothing Then Return Nothing
            For Each id In _records
                Dim r = TryCast(id.Target, SymbolTableRecord)
                If r IsNot Nothing AndAlso Not r._erased AndAlso String.Equals(r._name, name, StringComparison.OrdinalIgnoreCase) Then Return r
            Next
            Return Nothing
        End Function

        ' The id of the live record of that name, or ObjectId.Null.
        Friend Function LookupId(name As String) As ObjectId
            Dim r = Lookup(name)
            Return If(r Is Nothing, ObjectId.Null, r.ObjectId)
        End Function

        Friend Function Records() As List(Of SymbolTableRecord)
            Return _records.Select(Function(id) TryCast(id.Target, SymbolTableRecord)).Where(Function(r) r IsNot Nothing AndAlso Not r._erased).ToList()
        End Function

        Public Function Add(value As SymbolTableRecord) As ObjectId
            If _db Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eNoDatabase")
            If String.IsNullOrEmpty(value._name) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eInvalidSymbolTableName")
            ' A block named "*U", "*T" (a star and one letter) is anonymous: it takes the next free number, as the host names it.
            If value._name.Length = 2 AndAlso value._name(0) = "*"c AndAlso Char.IsLetter(value._name(1)) Then
                Dim n = 1
                While Lookup(value._name & n) IsNot Nothing : n += 1 : End While
                value._name = value._name & n
            End If
            If Lookup(value._name) IsNot Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.DuplicateKey, ErrorStatus), "eDuplicateRecordName")
            Geo.Touch(Me)
            Dim id = _db.AddObject(value, ObjectId)
            _records.Add(id)
            Return id
        End Function

        Public Function Has(key As String) As Boolean
            Return Lookup(key) IsNot Nothing
        End Function

        Default Public ReadOnly Property Item(key As String) As ObjectId
            Get
                Dim r = Lookup(key)
                If r Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.KeyNotFound, ErrorStatus), "eKeyNotFound")
                Return r.ObjectId
            End Get
        End Property

        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _records.Where(Function(id) Not id.IsErased).ToList().GetEnumerator()
        End Function
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Friend _name As String = ""

        Friend Sub New()
        End Sub

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                If value Is Nothing Then value = ""
                Dim tbl = TryCast(_ownerId.Target, SymbolTable)
                If tbl IsNot Nothing Then
                    Dim other = tbl.Lookup(value)
                    If other IsNot Nothing AndAlso other IsNot Me Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.DuplicateKey, ErrorStatus), "eDuplicateRecordName")
                End If
                ' Entities (and layers) name their layer and linetype here, so they follow a rename as they follow the id in the host.
                If _db IsNot Nothing AndAlso (TypeOf Me Is LayerTableRecord OrElse TypeOf Me Is LinetypeTableRecord) Then
                    For Each o In _db.Objects.Values
                        Dim e = TryCast(o, Entity), l = TryCast(o, LayerTableRecord)
                        If e IsNot Nothing AndAlso TypeOf Me Is LayerTableRecord AndAlso String.Equals(e._layer, _name, StringComparison.OrdinalIgnoreCase) Then Geo.Touch(e) : e._layer = value
                        If e IsNot Nothing AndAlso TypeOf Me Is LinetypeTableRecord AndAlso String.Equals(e._linetype, _name, StringComparison.OrdinalIgnoreCase) Then Geo.Touch(e) : e._linetype = value
                        If l IsNot Nothing AndAlso TypeOf Me Is LinetypeTableRecord AndAlso String.Equals(l._linetype, _name, StringComparison.OrdinalIgnoreCase) Then Geo.Touch(l) : l._linetype = value
                    Next
                End If
                _name = value
            End Set
        End Property

        ' Records that come from an external reference are named "xref|name".
        Public ReadOnly Property IsDependent As Boolean
            Get
                Return _name.Contains("|")
            End Get
        End Property
    End Class

    Public Class BlockTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    Public Class LayerTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    Public Class TextStyleTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    Public Class LinetypeTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    Public Class DimStyleTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    Public Class RegAppTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    Public Class UcsTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    Public Class ViewTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    Public Class ViewportTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Friend _color As Autodesk.AutoCAD.Colors.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(7)
        Friend _isLocked As Boolean
        Friend _isOff As Boolean
        Friend _isFrozen As Boolean
        Friend _isPlottable As Boolean = True
        Friend _linetype As String = "Continuous"
        Friend _lineWeight As Integer = -3

        Public Sub New()
        End Sub

        Public Property Color As Autodesk.AutoCAD.Colors.Color
            Get
                Return _color
            End Get
            Set(value As Autodesk.AutoCAD.Colors.Color)
                _color = value
            End Set
        End Property

        Public Property IsLocked As Boolean
            Get
                Return _isLocked
            End Get
            Set(value As Boolean)
                _isLocked = value
            End Set
        End Property

        Public Property IsFrozen As Boolean
            Get
                Return _isFrozen
            End Get
            Set(value As Boolean)
                _isFrozen = value
            End Set
        End Property

        Public Property IsOff As Boolean
            Get
                Return _isOff
            End Get
            Set(value As Boolean)
                _isOff = value
            End Set
        End Property

        Public Property IsPlottable As Boolean
            Get
                Return _isPlottable
            End Get
            Set(value As Boolean)
                _isPlottable = value
            End Set
        End Property

        ' The layer's linetype, kept by name as entities keep theirs.
        Public Property LinetypeObjectId As ObjectId
            Get
                Return If(_db Is Nothing, ObjectId.Null, _db.TableOf(Of LinetypeTableRecord)().LookupId(_linetype))
            End Get
            Set(value As ObjectId)
                _linetype = CType(value.Target, LinetypeTableRecord).Name
            End Set
        End Property
    End Class

    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord
        Friend _fileName As String = "txt"
        Friend _typeFace As String = ""
        Friend _bold As Boolean
        Friend _italic As Boolean
        Friend _obliquingAngle As Double
        Friend _textSize As Double
        Friend _xScale As Double = 1

        Public Sub New()
        End Sub

        Public Property FileName As String
            Get
                Return _fileName
            End Get
            Set(value As String)
                _fileName = value
            End Set
        End Property

        Public Property Font As Autodesk.AutoCAD.GraphicsInterface.FontDescriptor
            Get
                Return New Autodesk.AutoCAD.GraphicsInterface.FontDescriptor(_typeFace, _bold, _italic)
            End Get
            Set(value As Autodesk.AutoCAD.GraphicsInterface.FontDescriptor)
                _typeFace = value.TypeFace : _bold = value.Bold : _italic = value.Italic
            End Set
        End Property

        Public Property ObliquingAngle As Double
            Get
                Return _obliquingAngle
            End Get
            Set(value As Double)
                _obliquingAngle = value
            End Set
        End Property

        Public Property TextSize As Double
            Get
                Return _textSize
            End Get
            Set(value As Double)
                _textSize = value
            End Set
        End Property

        Public Property XScale As Double
            Get
                Return _xScale
            End Get
            Set(value As Double)
                _xScale = value
            End Set
        End Property
    End Class

    Public Class LinetypeTableRecord
        Inherits SymbolTableRecord
        Public Sub New()
        End Sub
    End Class

    Public Class DimStyleTableRecord
        Inherits SymbolTableRecord
        Friend Sub New()
        End Sub
    End Class

    Public Class RegAppTableRecord
        Inherits SymbolTableRecord
        Public Sub New()
        End Sub
    End Class

    Public Class UcsTableRecord
        Inherits SymbolTableRecord
        Public Sub New()
        End Sub

        Public Property Origin As Geometry.Point3d
    End Class

    ' A view: its centre, height and width in drawing units (plan view; a new drawing shows 0,0 to 420,297).
    Public Class ViewTableRecord
        Inherits SymbolTableRecord
        Public Sub New()
        End Sub

        Public Property CenterPoint As New Geometry.Point2d(210, 148.5)
        Public Property Height As Double = 297
        Public Property Width As Double = 420
    End Class

    ' A viewport; "*Active" holds the view of the drawing window.
    Public Class ViewportTableRecord
        Inherits SymbolTableRecord
        Friend Sub New()
        End Sub

        Public Property CenterPoint As New Geometry.Point2d(210, 148.5)
        Public Property Height As Double = 297
        Public Property Width As Double = 420
    End Class

    Public NotInheritable Class SymbolUtilityServices
        Private Sub New()
        End Sub

        Public Shared Function GetBlockModelSpaceId(db As Database) As ObjectId
            Return db.ModelSpaceId
        End Function
    End Class

    <Flags>
    Public Enum LayerStateMasks
        ''' <summary>
        ''' Only None is defined in this stub, while the host's enum names each bit, so callers here
        ''' must pass the cast integers that RestoreLayerState tests.
        ''' </summary>
        None = 0
    End Enum

    ' Named layer states of a database: on/off, frozen, locked, plot, colour, linetype and lineweight of every layer.
    Public Class LayerStateManager
        Inherits DisposableWrapper
        Private ReadOnly _db As Database

        Friend Sub New(db As Database)
            _db = db
        End Sub

        Public Function HasLayerState(name As String) As Boolean
            Return _db._layerStates.ContainsKey(name)
        End Function

        ' The names of the saved states (none are hidden or from xrefs here).
        Public Function GetLayerStateNames(includeHidden As Boolean, includeXref As Boolean) As String()
            Return _db._layerStates.Keys.ToArray()
        End Function

        Public Sub DeleteLayerState(name As String)
            If Not _db._layerStates.Remove(name) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.KeyNotFound, ErrorStatus), "eKeyNotFound")
        End Sub

        ''' <summary>
        ''' This stub ignores mask and viewportId and always saves every field of every live layer,
        ''' unlike the host, which saves only the properties the mask names.
        ''' </summary>
        Public Sub SaveLayerState(name As String, mask As LayerStateMasks, viewportId As ObjectId)
            If _db._layerStates.ContainsKey(name) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.DuplicateKey, ErrorStatus), "eDuplicateKey")
            Dim l As New List(Of LayerStateEntry)
            For Each r In _db.TableOf(Of LayerTableRecord)().Records().Cast(Of LayerTableRecord)()
                l.Add(New LayerStateEntry With {.Layer = r._name, .IsOff = r._isOff, .IsFrozen = r._isFrozen, .IsLocked = r._isLocked,
                      .Color = r._color.ToText(), .Linetype = r._linetype, .LineWeight = r._lineWeight, .IsPlottable = r._isPlottable})
            Next
            _db._layerStates(name) = l
        End Sub

        ' Mask bits: 1 on/off, 2 frozen, 4 locked, 8 plot, 32 colour, 64 linetype, 128 lineweight.
        Public Sub RestoreLayerState(name As String, viewportId As ObjectId, restoreFlags As Integer, mask As LayerStateMasks)
            ' This stub ignores viewportId and restoreFlags, so layers missing from the saved
            ' state keep their current settings, and saved layers no longer in the table are
            ' skipped.
            Dim l As List(Of LayerStateEntry) = Nothing
            If Not _db._layerStates.TryGetValue(name, l) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.KeyNotFound, ErrorStatus), "eKeyNotFound")
            Dim m = CInt(mask)
            Dim tbl = _db.TableOf(Of LayerTableRecord)()
            For Each e In l
                Dim r = TryCast(tbl.Lookup(e.Layer), LayerTableRecord)
                If r Is Nothing Then Continue For
                Geo.Touch(r)
                If (m And 1) <> 0 Then r._isOff = e.IsOff
                If (m And 2) <> 0 Then r._isFrozen = e.IsFrozen
                If (m And 4) <> 0 Then r._isLocked = e.IsLocked
                If (m And 8) <> 0 Then r._isPlottable = e.IsPlottable
                If (m And 32) <> 0 Then r._color = Autodesk.AutoCAD.Colors.Color.Parse(e.Color)
                If (m And 64) <> 0 Then r._linetype = e.Linetype
                If (m And 128) <> 0 Then r._lineWeight = e.LineWeight
            Next
        End Sub
    End Class

End Namespace
