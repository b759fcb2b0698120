' The CAD host stand-in: the drawing database, transactions, summary info, and the field store that saves, loads and copies objects.
' Drawing files are NOT DWG: they are the stand-in's own plain UTF-8 text format:
'   line 1 "CADSTANDIN-DRAWING 1", then a "[Database]" block and one block per object, "[<type full name> <hex handle>]",
'   each followed by one "<DeclaringClass>.<field>=<value>" line per kept field. Values: ~ (nothing), "text" (with \\ \" \n \r \t escapes),
'   numbers (invariant), 1/0 for booleans, #hex for an ObjectId (a handle), [a,b,...] for lists and arrays, [k:v,...] for dictionaries,
'   {field=value;...} for structures and plain objects, @base64 for a PNG image, and <type name> before a value whose type differs from the field's.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' Keeps a drawing as an in-memory table of objects keyed by handle, and copies, saves and
    ''' loads them by reflecting over their kept fields rather than through any DWG engine. DbStore
    ''' walks each type's fields up to RXObject, DisposableWrapper or ValueType; CopyValue, Encode
    ''' and Decode all recurse over those same fields. Database hands out handles in AddObject. Save
    ''' and Load round-trip the objects through the text format, and Copy, Wblock and the clone
    ''' methods are built on top of that. A Transaction snapshots each object the first time it is
    ''' opened or added, and Abort first runs the collected undo actions in reverse order and then
    ''' copies the snapshots back.
    ''' </summary>
    Friend NotInheritable Class RefComparer
        Implements IEqualityComparer(Of Object)
        Friend Shared ReadOnly Instance As New RefComparer()
        Public Shadows Function Equals(x As Object, y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals
            Return x Is y
        End Function
        Public Shadows Function GetHashCode(obj As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode
            Return System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(obj)
        End Function
    End Class

    Friend Module DbStore
        Private ReadOnly FieldCache As New Dictionary(Of Type, System.Reflection.FieldInfo())
        Private ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        <ThreadStatic> Friend LoadingDb As Database

        ' Instance fields kept for a type: all up the chain (below RXObject/DisposableWrapper), minus <NotKept> and delegates.
        Friend Function KeptFields(t As Type) As System.Reflection.FieldInfo()
            SyncLock FieldCache
                Dim r As System.Reflection.FieldInfo() = Nothing
                If FieldCache.TryGetValue(t, r) Then Return r
                Dim l As New List(Of System.Reflection.FieldInfo)
                Dim c = t
                While c IsNot Nothing AndAlso c IsNot GetType(Object) AndAlso c IsNot GetType(RXObject) AndAlso c IsNot GetType(DisposableWrapper) AndAlso c IsNot GetType(ValueType)
                    For Each f In c.GetFields(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.DeclaredOnly)
                        If f.IsNotSerialized OrElse f.IsDefined(GetType(NotKeptAttribute), False) Then Continue For
                        If GetType([Delegate]).IsAssignableFrom(f.FieldType) Then Continue For
                        l.Add(f)
                    Next
                    c = c.BaseType
                End While
                r = l.ToArray()
                FieldCache(t) = r
                Return r
            End SyncLock
        End Function

        Friend Function KeyOf(f As System.Reflection.FieldInfo) As String
            Return f.DeclaringType.Name & "." & f.Name
        End Function

        Friend Function CreateBlank(t As Type) As Object
            If t.IsValueType Then Return Activator.CreateInstance(t)
            If t.GetConstructor(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic, Nothing, Type.EmptyTypes, Nothing) IsNot Nothing Then
                Try
                    Return Activator.CreateInstance(t, True)
                Catch
                End Try
            End If
            Return System.Runtime.Serialization.FormatterServices.GetUninitializedObject(t)
        End Function

        Private Function IsPlainValue(t As Type) As Boolean
            Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Date) OrElse
                t Is GetType(ObjectId) OrElse t Is GetType(Point3d) OrElse t Is GetType(Vector3d) OrElse t Is GetType(Point2d) OrElse
                t Is GetType(Vector2d) OrElse t Is GetType(Matrix3d) OrElse t Is GetType(Handle) OrElse t Is GetType(Scale3d) OrElse t Is GetType(IntPtr) OrElse
                GetType(Database).IsAssignableFrom(t) OrElse GetType(DBObject).IsAssignableFrom(t) OrElse GetType(Type).IsAssignableFrom(t) OrElse
                GetType(Autodesk.AutoCAD.Colors.Color).IsAssignableFrom(t)
        End Function

        ' A deep copy of a kept value (database objects and databases are shared, not copied).
        Friend Function CopyValue(v As Object, seen As Dictionary(Of Object, Object)) As Object
            If v Is Nothing Then Return Nothing
            Dim t = v.GetType()
            If IsPlainValue(t) OrElse TypeOf v Is [Delegate] Then Return v
            If Not t.IsValueType Then
                Dim done As Object = Nothing
                If seen.TryGetValue(v, done) Then Return done
            End If
            If TypeOf v Is Drawing.Image Then
                Dim img = DirectCast(DirectCast(v, Drawing.Image).Clone(), Object)
                seen(v) = img
                Return img
            End If
            If t.IsArray Then
                Dim a = DirectCast(v, Array)
                Dim c = Array.CreateInstance(t.GetElementType(), a.Length)
                seen(v) = c
                For i = 0 To a.Length - 1
                    c.SetValue(CopyValue(a.GetValue(i), seen), i)
                Next
                Return c
            End If
            If TypeOf v Is IDictionary Then
                Dim c = DirectCast(CreateBlank(t), IDictionary)
                c.Clear()
                seen(v) = c
                For Each e As DictionaryEntry In DirectCast(v, IDictionary)
                    c.Add(CopyValue(e.Key, seen), CopyValue(e.Value, seen))
                Next
                Return c
            End If
            If TypeOf v Is IList AndAlso t.IsGenericType Then
                Dim c = DirectCast(Activator.CreateInstance(t), IList)
                seen(v) = c
                For Each e In DirectCast(v, IList)
                    c.Add(CopyValue(e, seen))
                Next
                Return c
            End If
            Dim fields = KeptFields(t)
            If t.IsValueType Then
                ' A boxed structure is copied whenever Visual Basic passes it on, so its fields are set in one call.
                Return System.Runtime.Serialization.FormatterServices.PopulateObjectMembers(Activator.CreateInstance(t), fields, fields.Select(Function(f) CopyValue(f.GetValue(v), seen)).ToArray())
            End If
            Dim copy = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(t)
            seen(v) = copy
            For Each f In fields
                f.SetValue(copy, CopyValue(f.GetValue(v), seen))
            Next
            For Each f In t.GetFields(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
                If (f.IsNotSerialized OrElse f.IsDefined(GetType(NotKeptAttribute), False)) AndAlso Not t.IsValueType Then f.SetValue(copy, f.GetValue(v))
            Next
            Return copy
        End Function

        ' Copies every kept field of src into dst (same type).
        Friend Sub CopyFields(src As Object, dst As Object)
            Dim seen As New Dictionary(Of Object, Object)(RefComparer.Instance)
            For Each f In KeptFields(src.GetType())
                f.SetValue(dst, CopyValue(f.GetValue(src), seen))
            Next
        End Sub

        Friend Function Snapshot(o As DBObject) As DBObject
            Dim s = DirectCast(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(o.GetType()), DBObject)
            CopyFields(o, s)
            Return s
        End Function

        ' Point3d values held in an object's own fields (and lists/arrays of them).
        Friend Function PointsOf(o As Object) As List(Of Point3d)
            Dim l As New List(Of Point3d)
            For Each f In KeptFields(o.GetType())
                If f.DeclaringType Is GetType(DBObject) OrElse f.DeclaringType Is GetType(Entity) Then Continue For
                Dim v = f.GetValue(o)
                If TypeOf v Is Point3d Then
                    l.Add(DirectCast(v, Point3d))
                ElseIf TypeOf v Is IEnumerable(Of Point3d) Then
                    l.AddRange(DirectCast(v, IEnumerable(Of Point3d)))
                End If
            Next
            Return l
        End Function

        ' Transforms Point3d fields as points and Vector3d fields as vectors, lists and arrays of them too.
        Friend Sub TransformFields(o As Object, m As Matrix3d)
            For Each f In KeptFields(o.GetType())
                If f.DeclaringType Is GetType(DBObject) OrElse f.DeclaringType Is GetType(Entity) Then Continue For
                Dim v = f.GetValue(o)
                If TypeOf v Is Point3d Then
                    f.SetValue(o, DirectCast(v, Point3d).TransformBy(m))
                ElseIf TypeOf v Is Vector3d Then
                    f.SetValue(o, DirectCast(v, Vector3d).TransformBy(m))
                ElseIf TypeOf v Is List(Of Point3d) Then
                    Dim l = DirectCast(v, List(Of Point3d))
                    For i = 0 To l.Count - 1
                        l(i) = l(i).TransformBy(m)
                    Next
                ElseIf TypeOf v Is Point3d() Then
                    Dim a = DirectCast(v, Point3d())
                    For i = 0 To a.Length - 1
                        a(i) = a(i).TransformBy(m)
                    Next
                End If
            Next
        End Sub

        ' ---- text encoding ----
        Private Function TypeName(t As Type) As String
            If t.Assembly Is GetType(DbStore).Assembly OrElse t.Assembly Is GetType(Object).Assembly Then Return t.FullName
            Return t.AssemblyQualifiedName
        End Function

        Private Function ResolveType(name As String) As Type
            Dim t = Type.GetType(name, False)
            If t Is Nothing Then t = GetType(DbStore).Assembly.GetType(name, False)
            Return t
        End Function

        Friend Sub Encode(v As Object, declared As Type, sb As System.Text.StringBuilder, depth As Integer)
            If depth > 64 Then Throw New InvalidOperationException("object graph too deep to save")
            If v Is Nothing OrElse TypeOf v Is [Delegate] Then sb.Append("~"c) : Return
            If TypeOf v Is DBObject OrElse TypeOf v Is Database OrElse TypeOf v Is Type Then sb.Append("~"c) : Return
            Dim t = v.GetType()
            If t IsNot declared Then sb.Append("<"c).Append(TypeName(t)).Append(">"c)
            If TypeOf v Is String Then
                sb.Append(""""c)
                For Each ch In DirectCast(v, String)
                    Select Case ch
                        Case "\"c : sb.Append("\\")
                        Case """"c : sb.Append("\""")
                        Case ControlChars.Lf : sb.Append("\n")
                        Case ControlChars.Cr : sb.Append("\r")
                        Case ControlChars.Tab : sb.Append("\t")
                        Case Else
                            If AscW(ch) < 32 Then sb.Append("\u").Append(AscW(ch).ToString("X4")) Else sb.Append(ch)
                    End Select
                Next
                sb.Append(""""c)
            ElseIf TypeOf v Is Boolean Then
                sb.Append(If(DirectCast(v, Boolean), "1", "0"))
            ElseIf TypeOf v Is Char Then
                sb.Append(AscW(DirectCast(v, Char)))
            ElseIf t.IsEnum Then
                sb.Append(Convert.ToInt64(v).ToString(Inv))
            ElseIf TypeOf v Is Double Then
                sb.Append(DirectCast(v, Double).ToString("R", Inv))
            ElseIf TypeOf v Is Single Then
                sb.Append(DirectCast(v, Single).ToString("R", Inv))
            ElseIf t.IsPrimitive AndAlso Not TypeOf v Is IntPtr AndAlso Not TypeOf v Is UIntPtr OrElse TypeOf v Is Decimal Then
                sb.Append(Convert.ToString(v, Inv))
            ElseIf TypeOf v Is IntPtr Then
                sb.Append(DirectCast(v, IntPtr).ToInt64().ToString(Inv))
            ElseIf TypeOf v Is Date Then
                sb.Append(DirectCast(v, Date).Ticks.ToString(Inv))
            ElseIf TypeOf v Is ObjectId Then
                sb.Append("#"c).Append(DirectCast(v, ObjectId).H.ToString("X"))
            ElseIf TypeOf v Is Autodesk.AutoCAD.Colors.Color Then
                Encode(DirectCast(v, Autodesk.AutoCAD.Colors.Color).ToText(), GetType(String), sb, depth + 1)
            ElseIf TypeOf v Is Drawing.Image Then
                Using ms As New MemoryStream()
                    DirectCast(v, Drawing.Image).Save(ms, Drawing.Imaging.ImageFormat.Png)
                    sb.Append("@"c).Append(Convert.ToBase64String(ms.ToArray()))
                End Using
            ElseIf t.IsArray Then
                sb.Append("["c)
                Dim first = True
                For Each e In DirectCast(v, Array)
                    If Not first Then sb.Append(","c)
                    first = False
                    Encode(e, t.GetElementType(), sb, depth + 1)
                Next
                sb.Append("]"c)
            ElseIf TypeOf v Is IDictionary Then
                Dim kt = GetType(Object), vt = GetType(Object)
                If t.IsGenericType AndAlso t.GetGenericArguments().Length = 2 Then kt = t.GetGenericArguments()(0) : vt = t.GetGenericArguments()(1)
                sb.Append("["c)
                Dim first = True
                For Each e As DictionaryEntry In DirectCast(v, IDictionary)
                    If Not first Then sb.Append(","c)
                    first = False
                    Encode(e.Key, kt, sb, depth + 1)
                    sb.Append(":"c)
                    Encode(e.Value, vt, sb, depth + 1)
                Next
                sb.Append("]"c)
            ElseIf TypeOf v Is IList AndAlso t.IsGenericType Then
                Dim et = t.GetGenericArguments()(0)
                sb.Append("["c)
                Dim first = True
                For Each e In DirectCast(v, IList)
                    If Not first Then sb.Append(","c)
                    first = False
                    Encode(e, et, sb, depth + 1)
                Next
                sb.Append("]"c)
            Else
                sb.Append("{"c)
                Dim first = True
                For Each f In KeptFields(t)
                    If Not first Then sb.Append(";"c)
                    first = False
                    sb.Append(KeyOf(f)).Append("="c)
                    Encode(f.GetValue(v), f.FieldType, sb, depth + 1)
                Next
                sb.Append("}"c)
            End If
        End Sub

        Private Function Token(s As String, ByRef pos As Integer) As String
            Dim start = pos
            While pos < s.Length AndAlso ",;]}:".IndexOf(s(pos)) < 0
                pos += 1
            End While
            Return s.Substring(start, pos - start)
        End Function

        Private Sub Expect(s As String, ByRef pos As Integer, ch As Char)
            If pos >= s.Length OrElse s(pos) <> ch Then Throw New FormatException("expected " & ch & " at " & pos)
            pos += 1
        End Sub

        Friend Function Decode(s As String, ByRef pos As Integer, declared As Type) As Object
            If pos < s.Length AndAlso s(pos) = "~"c Then pos += 1 : Return Nothing
            Dim t = declared
            If pos < s.Length AndAlso s(pos) = "<"c Then
                Dim e = s.IndexOf(">"c, pos)
                Dim name = s.Substring(pos + 1, e - pos - 1)
                pos = e + 1
                t = ResolveType(name)
                If t Is Nothing Then Throw New FormatException("unknown type " & name)
            End If
            If t Is GetType(String) OrElse (t Is GetType(Object) AndAlso pos < s.Length AndAlso s(pos) = """"c) Then
                Expect(s, pos, """"c)
                Dim sb As New System.Text.StringBuilder()
                While s(pos) <> """"c
                    If s(pos) = "\"c Then
                        pos += 1
                        Select Case s(pos)
                            Case "n"c : sb.Append(ControlChars.Lf)
                            Case "r"c : sb.Append(ControlChars.Cr)
                            Case "t"c : sb.Append(ControlChars.Tab)
                            Case "u"c : sb.Append(ChrW(Convert.ToInt32(s.Substring(pos + 1, 4), 16))) : pos += 4
                            Case Else : sb.Append(s(pos))
                        End Select
                    Else
                        sb.Append(s(pos))
                    End If
                    pos += 1
                End While
                pos += 1
                Return sb.ToString()
            End If
            If t Is GetType(Boolean) Then Return Token(s, pos) = "1"
            If t Is GetType(Char) Then Return ChrW(CInt(Token(s, pos)))
            If t.IsEnum Then Return [Enum].ToObject(t, Long.Parse(Token(s, pos), Inv))
            If t Is GetType(IntPtr) Then Return New IntPtr(Long.Parse(Token(s, pos), Inv))
            If t Is GetType(Date) Then Return New Date(Long.Parse(Token(s, pos), Inv))
            If t.IsPrimitive OrElse t Is GetType(Decimal) Then Return Convert.ChangeType(Token(s, pos), t, Inv)
            If t Is GetType(ObjectId) Then
                Expect(s, pos, "#"c)
                Dim h = Convert.ToInt64(Token(s, pos), 16)
                Return If(h = 0 OrElse LoadingDb Is Nothing, ObjectId.Null, New ObjectId(LoadingDb, h))
            End If
            If GetType(Autodesk.AutoCAD.Colors.Color).IsAssignableFrom(t) Then
                Return Autodesk.AutoCAD.Colors.Color.Parse(CStr(Decode(s, pos, GetType(String))))
            End If
            If pos < s.Length AndAlso s(pos) = "@"c Then
                pos += 1
                Dim bytes = Convert.FromBase64String(Token(s, pos))
                Using ms As New MemoryStream(bytes)
                    Return New Drawing.Bitmap(New Drawing.Bitmap(ms))
                End Using
            End If
            If t.IsArray Then
                Dim items = DecodeList(s, pos, t.GetElementType())
                Dim a = Array.CreateInstance(t.GetElementType(), items.Count)
                For i = 0 To items.Count - 1
                    a.SetValue(items(i), i)
                Next
                Return a
            End If
            If GetType(IDictionary).IsAssignableFrom(t) Then
                Dim kt = GetType(Object), vt = GetType(Object)
                If t.IsGenericType AndAlso t.GetGenericArguments().Length = 2 Then kt = t.GetGenericArguments()(0) : vt = t.GetGenericArguments()(1)
                Dim d = DirectCast(CreateBlank(t), IDictionary)
                d.Clear()
                Expect(s, pos, "["c)
                While s(pos) <> "]"c
                    Dim k = Decode(s, pos, kt)
                    Expect(s, pos, ":"c)
                    d(k) = Decode(s, pos, vt)
                    If s(pos) = ","c Then pos += 1
                End While
                pos += 1
                Return d
            End If
            If GetType(IList).IsAssignableFrom(t) AndAlso t.IsGenericType Then
                Dim l = DirectCast(Activator.CreateInstance(t), IList)
                For Each e In DecodeList(s, pos, t.GetGenericArguments()(0))
                    l.Add(e)
                Next
                Return l
            End If
            Dim fields = KeptFields(t)
            Dim setF As New List(Of System.Reflection.MemberInfo), setV As New List(Of Object)
            Expect(s, pos, "{"c)
            While s(pos) <> "}"c
                Dim e = s.IndexOf("="c, pos)
                Dim key = s.Substring(pos, e - pos)
                pos = e + 1
                Dim f = fields.FirstOrDefault(Function(x) KeyOf(x) = key)
                Dim v = Decode(s, pos, If(f Is Nothing, GetType(Object), f.FieldType))
                If f IsNot Nothing Then setF.Add(f) : setV.Add(v)
                If s(pos) = ";"c Then pos += 1
            End While
            pos += 1
            Return System.Runtime.Serialization.FormatterServices.PopulateObjectMembers(If(t.IsValueType, Activator.CreateInstance(t), CreateBlank(t)), setF.ToArray(), setV.ToArray())
        End Function

        Private Function DecodeList(s As String, ByRef pos As Integer, et As Type) As List(Of Object)
            Dim l As New List(Of Object)
            Expect(s, pos, "["c)
            While s(pos) <> "]"c
                l.Add(Decode(s, pos, et))
                If s(pos) = ","c Then pos += 1
            End While
            pos += 1
            Return l
        End Function

        Friend Sub WriteFields(o As Object, w As TextWriter)
            For Each f In KeptFields(o.GetType())
                Dim sb As New System.Text.StringBuilder()
                sb.Append(KeyOf(f)).Append("="c)
                Encode(f.GetValue(o), f.FieldType, sb, 0)
                w.WriteLine(sb.ToString())
            Next
        End Sub

        Friend Sub ReadField(o As Object, line As String)
            Dim e = line.IndexOf("="c)
            If e <= 0 Then Return
            Dim key = line.Substring(0, e)
            Dim f = KeptFields(o.GetType()).FirstOrDefault(Function(x) KeyOf(x) = key)
            If f Is Nothing Then Return
            Dim pos = e + 1
            f.SetValue(o, Decode(line, pos, f.FieldType))
        End Sub
    End Module

    Public NotInheritable Class DatabaseSummaryInfo
        Friend Title As String = ""
        Friend Subject As String = ""
        Friend Author As String = ""
        Friend Keywords As String = ""
        Friend Comments As String = ""
        Friend LastSavedBy As String = ""
        Friend RevisionNumber As String = ""
        Friend HyperlinkBase As String = ""
        Friend CustomKeys As New List(Of String)
        Friend CustomValues As New List(Of String)

        Friend Sub New()
        End Sub
    End Class

    Public Class DatabaseSummaryInfoBuilder
        Private ReadOnly _custom As New Specialized.OrderedDictionary()

        Public Property Title As String
        Public Property Subject As String
        Public Property Author As String
        Public Property Keywords As String
        Public Property Comments As String
        Public Property LastSavedBy As String
        Public Property RevisionNumber As String
        Public Property HyperlinkBase As String

        Public Sub New(info As DatabaseSummaryInfo)
            If info Is Nothing Then info = New DatabaseSummaryInfo()
            Title = info.Title : Subject = info.Subject : Author = info.Author : Keywords = info.Keywords
            Comments = info.Comments : LastSavedBy = info.LastSavedBy : RevisionNumber = info.RevisionNumber : HyperlinkBase = info.HyperlinkBase
            For i = 0 To info.CustomKeys.Count - 1
                _custom(info.CustomKeys(i)) = info.CustomValues(i)
            Next
        End Sub

        Public ReadOnly Property CustomPropertyTable As IDictionary
            Get
                Return _custom
            End Get
        End Property

        Public Function ToDatabaseSummaryInfo() As DatabaseSummaryInfo
            Dim i As New DatabaseSummaryInfo With {.Title = If(Title, ""), .Subject = If(Subject, ""), .Author = If(Author, ""), .Keywords = If(Keywords, ""),
                .Comments = If(Comments, ""), .LastSavedBy = If(LastSavedBy, ""), .RevisionNumber = If(RevisionNumber, ""), .HyperlinkBase = If(HyperlinkBase, "")}
            For Each e As DictionaryEntry In _custom
                i.CustomKeys.Add(CStr(e.Key))
                i.CustomValues.Add(If(e.Value Is Nothing, "", e.Value.ToString()))
            Next
            Return i
        End Function
    End Class

    Public Class DatabaseIOEventArgs
        Inherits EventArgs
        Private ReadOnly _fileName As String
        Friend Sub New(fileName As String)
            _fileName = fileName
        End Sub
        Public ReadOnly Property FileName As String
            Get
                Return _fileName
            End Get
        End Property
    End Class

    Public Class ObjectEventArgs
        Inherits EventArgs
        Private ReadOnly _obj As DBObject
        Friend Sub New(obj As DBObject)
            _obj = obj
        End Sub
        Public ReadOnly Property DBObject As DBObject
            Get
                Return _obj
            End Get
        End Property
    End Class

    ' One saved layer state: per layer its visibility, lock and look.
    Friend Class LayerStateEntry
        Friend Layer As String
        Friend IsOff As Boolean
        Friend IsFrozen As Boolean
        Friend IsLocked As Boolean
        Friend Color As String
        Friend Linetype As String
        Friend LineWeight As Integer
        Friend IsPlottable As Boolean
    End Class

    Public Class Database
        Inherits DisposableWrapper

        <NotKept> Friend Objects As New Dictionary(Of Long, DBObject)
        <NotKept> Friend Serial As Integer
        <NotKept> Private _tm As TransactionManager
        <NotKept> Friend Filename As String
        <NotKept> Private Shared ReadOnly Registry As New List(Of WeakReference)
        ' The database new entities take their defaults from when they have none (the host sets it to the active document's).
        <NotKept> Friend Shared Working As Database

        Friend _nextHandle As Long = 1
        Friend _nodId As ObjectId
        Friend _blockTableId As ObjectId
        Friend _layerTableId As ObjectId
        Friend _textStyleTableId As ObjectId
        Friend _linetypeTableId As ObjectId
        Friend _dimStyleTableId As ObjectId
        Friend _regAppTableId As ObjectId
        Friend _ucsTableId As ObjectId
        Friend _viewTableId As ObjectId
        Friend _viewportTableId As ObjectId
        Friend _clayer As ObjectId
        Friend _cecolor As Autodesk.AutoCAD.Colors.Color
        Friend _celtype As ObjectId
        Friend _celtscale As Double = 1
        Friend _celweight As Integer = -1
        Friend _dimtad As Integer
        Friend _currentSpaceId As ObjectId
        Friend _fingerprint As String = "{" & Guid.NewGuid().ToString().ToUpperInvariant() & "}"
        Friend _regenmode As Boolean = True
        Friend _retainThumbnail As Boolean
        Friend _summary As New DatabaseSummaryInfo()
        Friend _thumbnail As Drawing.Bitmap
        Friend _extMin As Point3d
        Friend _extMax As Point3d
        Friend _layerStates As New Dictionary(Of String, List(Of LayerStateEntry))(StringComparer.OrdinalIgnoreCase)
        Friend _version As DwgVersion = DwgVersion.Current

        Public Event BeginSave As EventHandler(Of DatabaseIOEventArgs)
        Public Event ObjectAppended As EventHandler(Of ObjectEventArgs)

        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            SyncLock Registry
                Registry.Add(New WeakReference(Me))
                Serial = Registry.Count
            End SyncLock
            _tm = New TransactionManager(Me)
            If buildDefaultDrawing Then
                BuildDefault()
                If Not noDocument OrElse Working Is Nothing Then Working = Me
            End If
        End Sub

        Friend Shared Function FromSerial(serial As Integer) As Database
            SyncLock Registry
                If serial < 1 OrElse serial > Registry.Count Then Return Nothing
                Return TryCast(Registry(serial - 1).Target, Database)
            End SyncLock
        End Function

        Private Sub BuildDefault()
            Dim nod As New DBDictionary()
            AddObject(nod, ObjectId.Null)
            _nodId = nod.ObjectId
            _blockTableId = AddTable(New BlockTable())
            _layerTableId = AddTable(New LayerTable())
            _textStyleTableId = AddTable(New TextStyleTable())
            _linetypeTableId = AddTable(New LinetypeTable())
            _dimStyleTableId = AddTable(New DimStyleTable())
            _regAppTableId = AddTable(New RegAppTable())
            _ucsTableId = AddTable(New UcsTable())
            _viewTableId = AddTable(New ViewTable())
            _viewportTableId = AddTable(New ViewportTable())
            Dim lt = DirectCast(_linetypeTableId.Target, SymbolTable)
            For Each n In {"ByBlock", "ByLayer", "Continuous"}
                lt.Add(New LinetypeTableRecord() With {.Name = n})
            Next
            _celtype = lt.Lookup("ByLayer").ObjectId
            Dim layers = DirectCast(_layerTableId.Target, SymbolTable)
            _clayer = layers.Add(New LayerTableRecord() With {.Name = "0"})
            DirectCast(_textStyleTableId.Target, SymbolTable).Add(New TextStyleTableRecord() With {.Name = "Standard"})
            DirectCast(_dimStyleTableId.Target, SymbolTable).Add(New DimStyleTableRecord() With {.Name = "Standard"})
            DirectCast(_regAppTableId.Target, SymbolTable).Add(New RegAppTableRecord() With {.Name = "ACAD"})
            DirectCast(_viewportTableId.Target, SymbolTable).Add(New ViewportTableRecord() With {.Name = "*Active"})
            Dim bt = DirectCast(_blockTableId.Target, SymbolTable)
            Dim ms = New BlockTableRecord() With {.Name = "*Model_Space"}
            Dim ps = New BlockTableRecord() With {.Name = "*Paper_Space"}
            bt.Add(ms)
            bt.Add(ps)
            nod.SetAt("ACAD_GROUP", New DBDictionary())
            Dim layouts As New DBDictionary()
            nod.SetAt("ACAD_LAYOUT", layouts)
            ms._layoutId = layouts.SetAt("Model", New Layout("Model", ms.ObjectId, 0))
            ps._layoutId = layouts.SetAt("Layout1", New Layout("Layout1", ps.ObjectId, 1))
            _currentSpaceId = ms.ObjectId
        End Sub

        Private Function AddTable(t As SymbolTable) As ObjectId
            AddObject(t, ObjectId.Null)
            Return t.ObjectId
        End Function

        Friend Function ObjectIdOf(handle As Long) As ObjectId
            Return If(handle = 0, ObjectId.Null, New ObjectId(Me, handle))
        End Function

        ' Puts a new object into the database under an owner; a running transaction removes it again on Abort.
        Friend Function AddObject(obj As DBObject, ownerId As ObjectId) As ObjectId
            If obj._db IsNot Nothing Then
                If obj._db Is Me Then Return obj.ObjectId
                Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eAlreadyInDb")
            End If
            Dim h = _nextHandle
            _nextHandle += 1
            obj._db = Me
            obj._handle = h
            obj._ownerId = ownerId
            obj._erased = False
            Objects(h) = obj
            Dim tx = _tm.TopTransaction
            If tx IsNot Nothing Then
                tx.Undo.Add(Sub()
                                Objects.Remove(h)
                                obj._db = Nothing
                                obj._handle = 0
                            End Sub)
            End If
            obj.OnAddedToDatabase()
            RaiseEvent ObjectAppended(Me, New ObjectEventArgs(obj))
            Return obj.ObjectId
        End Function

        Friend Function Resolve(handle As Long) As DBObject
            Dim o As DBObject = Nothing
            Objects.TryGetValue(handle, o)
            Return o
        End Function

        Friend Function Open(id As ObjectId, openErased As Boolean) As DBObject
            Dim o = If(id.Db Is Me, Resolve(id.H), Nothing)
            If o Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eUnknownHandle")
            If o._erased AndAlso Not openErased Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.WasErased, ErrorStatus), "eWasErased")
            Return o
        End Function

        Friend Function TableOf(Of T As SymbolTableRecord)() As SymbolTable
            Dim id As ObjectId
            Select Case GetType(T).Name
                Case NameOf(LayerTableRecord) : id = _layerTableId
                Case NameOf(LinetypeTableRecord) : id = _linetypeTableId
                Case NameOf(TextStyleTableRecord) : id = _textStyleTableId
                Case NameOf(BlockTableRecord) : id = _blockTableId
                Case NameOf(DimStyleTableRecord) : id = _dimStyleTableId
                Case NameOf(RegAppTableRecord) : id = _regAppTableId
                Case NameOf(UcsTableRecord) : id = _ucsTableId
                Case NameOf(ViewTableRecord) : id = _viewTableId
                Case Else : id = _viewportTableId
            End Select
            Dim tbl = TryCast(id.Target, SymbolTable)
            If tbl Is Nothing Then Return New BlockTable()
            Return tbl
        End Function

        Friend ReadOnly Property ModelSpaceId As ObjectId
            Get
                Return TableOf(Of BlockTableRecord)().LookupId("*Model_Space")
            End Get
        End Property

        Friend ReadOnly Property PaperSpaceId As ObjectId
            Get
                Return TableOf(Of BlockTableRecord)().LookupId("*Paper_Space")
            End Get
        End Property

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return _tm
            End Get
        End Property

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return _blockTableId
            End Get
        End Property

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return _layerTableId
            End Get
        End Property

        Public ReadOnly Property TextStyleTableId As ObjectId
            Get
                Return _textStyleTableId
            End Get
        End Property

        Public ReadOnly Property LinetypeTableId As ObjectId
            Get
                Return _linetypeTableId
            End Get
        End Property

        Public ReadOnly Property DimStyleTableId As ObjectId
            Get
                Return _dimStyleTableId
            End Get
        End Property

        Public ReadOnly Property RegAppTableId As ObjectId
            Get
                Return _regAppTableId
            End Get
        End Property

        Public ReadOnly Property UcsTableId As ObjectId
            Get
                Return _ucsTableId
            End Get
        End Property

        Public ReadOnly Property ViewTableId As ObjectId
            Get
                Return _viewTableId
            End Get
        End Property

        Public ReadOnly Property ViewportTableId As ObjectId
            Get
                Return _viewportTableId
            End Get
        End Property

        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
            Get
                Return _nodId
            End Get
        End Property

        Public ReadOnly Property LayoutDictionaryId As ObjectId
            Get
                Return CType(_nodId.Target, DBDictionary).GetAt("ACAD_LAYOUT")
            End Get
        End Property

        Public ReadOnly Property GroupDictionaryId As ObjectId
            Get
                Dim nod = TryCast(_nodId.Target, DBDictionary)
                Return If(nod Is Nothing, ObjectId.Null, nod.Lookup("ACAD_GROUP"))
            End Get
        End Property

        Public Property Clayer As ObjectId
            Get
                Return _clayer
            End Get
            Set(value As ObjectId)
                If Not TypeOf value.Target Is LayerTableRecord Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eInvalidInput")
                _clayer = value
            End Set
        End Property

        Public Property Cecolor As Autodesk.AutoCAD.Colors.Color
            Get
                Return If(_cecolor, Autodesk.AutoCAD.Colors.Color.FromColorIndex(256))
            End Get
            Set(value As Autodesk.AutoCAD.Colors.Color)
                _cecolor = value
            End Set
        End Property

        Public Property Celtype As ObjectId
            Get
                Return _celtype
            End Get
            Set(value As ObjectId)
                _celtype = value
            End Set
        End Property

        Public Property Celtscale As Double
            Get
                Return _celtscale
            End Get
            Set(value As Double)
                _celtscale = value
            End Set
        End Property

        ' The global linetype scale (LTSCALE).
        Public Property Ltscale As Double = 1

        Public Property Celweight As LineWeight
            Get
                Return CType(_celweight, LineWeight)
            End Get
            Set(value As LineWeight)
                _celweight = CInt(value)
            End Set
        End Property

        Public Property Dimtad As Integer
            Get
                Return _dimtad
            End Get
            Set(value As Integer)
                _dimtad = value
            End Set
        End Property

        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                If _currentSpaceId.IsNull OrElse _currentSpaceId.IsErased Then Return ModelSpaceId
                Return _currentSpaceId
            End Get
        End Property

        ' The host switches model/paper space through this.
        Friend Sub SetCurrentSpace(id As ObjectId)
            _currentSpaceId = id
        End Sub

        ' The format the drawing file was last saved in (SaveAs keeps it in the file).
        Public ReadOnly Property OriginalFileVersion As DwgVersion
            Get
                Return _version
            End Get
        End Property

        Public ReadOnly Property FingerprintGuid As String
            Get
                Return _fingerprint
            End Get
        End Property

        Public Property Regenmode As Boolean
            Get
                Return _regenmode
            End Get
            Set(value As Boolean)
                _regenmode = value
            End Set
        End Property

        Public Property RetainOriginalThumbnailBitmap As Boolean
            Get
                Return _retainThumbnail
            End Get
            Set(value As Boolean)
                _retainThumbnail = value
            End Set
        End Property

        Public Property SummaryInfo As DatabaseSummaryInfo
            Get
                Return _summary
            End Get
            Set(value As DatabaseSummaryInfo)
                _summary = If(value, New DatabaseSummaryInfo())
            End Set
        End Property

        Public Property ThumbnailBitmap As Drawing.Bitmap
            Get
                Return _thumbnail
            End Get
            Set(value As Drawing.Bitmap)
                _thumbnail = If(value Is Nothing, Nothing, New Drawing.Bitmap(value))
            End Set
        End Property

        Public ReadOnly Property LayerStateManager As LayerStateManager
            Get
                Return New LayerStateManager(Me)
            End Get
        End Property

        ''' <summary>
        ''' createIfNotFound and identifier are ignored here, so an unknown handle always throws
        ''' eUnknownHandle. In AutoCAD, createIfNotFound set to True makes an ObjectId for a handle
        ''' that is not in the database.
        ''' </summary>
        Public Function GetObjectId(createIfNotFound As Boolean, objHandle As Handle, identifier As Integer) As ObjectId
            Dim o = Resolve(objHandle.Value)
            If o Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eUnknownHandle")
            Return o.ObjectId
        End Function

        ' Extents of model space kept as the drawing's extents.
        Public Sub UpdateExt(findExtents As Boolean)
            ' findExtents is ignored in this stub, so extents are always recomputed from the model
            ' space entities. In AutoCAD, False leaves the stored extents alone. When no entity
            ' gives extents, the previous values stay.
            Dim ext As New Extents3d()
            Dim ms = TryCast(ModelSpaceId.Target, BlockTableRecord)
            If ms IsNot Nothing Then
                For Each id In ms._entities
                    Dim e = TryCast(id.Target, Entity)
                    If e Is Nothing OrElse e._erased Then Continue For
                    Try
                        ext.AddExtents(e.GeometricExtents)
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                Next
            End If
            If ext.IsSet Then _extMin = ext.MinPoint : _extMax = ext.MaxPoint
        End Sub

        ' A new external reference block of that name for the drawing file (its content stays in the file).
        Public Function AttachXref(fileName As String, blockName As String) As ObjectId
            If Not File.Exists(fileName) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.FileNotFound, ErrorStatus), "eFileNotFound")
            Return TableOf(Of BlockTableRecord)().Add(New BlockTableRecord() With {.Name = blockName, ._pathName = Path.GetFullPath(fileName)})
        End Function

        Public Sub DetachXref(xrefId As ObjectId)
            Dim btr = TryCast(xrefId.Target, BlockTableRecord)
            If btr Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eInvalidInput")
            For Each o In Objects.Values.ToList()
                Dim br = TryCast(o, BlockReference)
                If br IsNot Nothing AndAlso Not br._erased AndAlso br._blockId = xrefId Then Geo.Touch(br) : br.Erase()
            Next
            Geo.Touch(btr)
            btr.Erase()
        End Sub

        ' ---- files ----
        Friend Sub Save(w As TextWriter)
            w.WriteLine("CADSTANDIN-DRAWING 1")
            w.WriteLine("[Database]")
            DbStore.WriteFields(Me, w)
            For Each kv In Objects.OrderBy(Function(x) x.Key)
                If kv.Value._erased Then Continue For
                w.WriteLine("[" & kv.Value.GetType().FullName & " " & kv.Key.ToString("X") & "]")
                DbStore.WriteFields(kv.Value, w)
            Next
        End Sub

        Friend Sub Load(r As TextReader)
            Dim first = r.ReadLine()
            If first Is Nothing OrElse Not first.StartsWith("CADSTANDIN-DRAWING") Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidDwgFile, ErrorStatus), "eDwgNotRecognized")
            Objects.Clear()
            Dim prev = DbStore.LoadingDb
            DbStore.LoadingDb = Me
            Try
                Dim current As Object = Nothing
                Dim line = r.ReadLine()
                While line IsNot Nothing
                    If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                        Dim head = line.Substring(1, line.Length - 2)
                        If head = "Database" Then
                            current = Me
                        Else
                            Dim sp = head.LastIndexOf(" "c)
                            Dim t = GetType(DbStore).Assembly.GetType(head.Substring(0, sp), False)
                            If t Is Nothing Then
                                current = Nothing
                            Else
                                Dim o = DirectCast(DbStore.CreateBlank(t), DBObject)
                                o._db = Me
                                o._handle = Convert.ToInt64(head.Substring(sp + 1), 16)
                                Objects(o._handle) = o
                                current = o
                            End If
                        End If
                    ElseIf current IsNot Nothing AndAlso line.Length > 0 Then
                        Try
                            DbStore.ReadField(current, line)
                        Catch ex As System.Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is IndexOutOfRangeException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                        End Try
                    End If
                    line = r.ReadLine()
                End While
            Finally
                DbStore.LoadingDb = prev
            End Try
            If Objects.Count > 0 Then _nextHandle = Math.Max(_nextHandle, Objects.Keys.Max() + 1)
            ' Layer state names ignore case, as before the save (the file keeps the entries, not the comparer).
            _layerStates = New Dictionary(Of String, List(Of LayerStateEntry))(_layerStates, StringComparer.OrdinalIgnoreCase)
            For Each o In Objects.Values.ToList()
                o.OnLoaded()
            Next
        End Sub

        ''' <summary>
        ''' fileSharing, allowCPConversion and password are ignored in this stub, so no file lock is
        ''' taken and nothing is decrypted. AutoCAD uses them for sharing mode, code page conversion
        ''' and password-protected drawings.
        ''' </summary>
        Public Sub ReadDwgFile(fileName As String, fileSharing As FileShare, allowCPConversion As Boolean, password As String)
            If Not File.Exists(fileName) Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.FileNotFound, ErrorStatus), "eFileNotFound")
            Using r As New StreamReader(fileName, New System.Text.UTF8Encoding(False))
                Load(r)
            End Using
            Filename = Path.GetFullPath(fileName)
        End Sub

        ''' <summary>
        ''' version only sets what OriginalFileVersion reports, and the text format is written
        ''' whatever it is. AutoCAD writes a DWG file of the requested version.
        ''' </summary>
        Public Sub SaveAs(fileName As String, version As DwgVersion)
            RaiseEvent BeginSave(Me, New DatabaseIOEventArgs(fileName))
            Dim full = Path.GetFullPath(fileName)
            Dim tmp = full & ".tmp"
            _version = version
            Using w As New StreamWriter(tmp, False, New System.Text.UTF8Encoding(False))
                Save(w)
            End Using
            If File.Exists(full) Then File.Delete(full)
            File.Move(tmp, full)
            Filename = full
        End Sub

        ' A copy of this whole database (same handles) in a new database.
        Friend Function Copy() As Database
            Dim sb As New System.Text.StringBuilder()
            Using w As New StringWriter(sb)
                Save(w)
            End Using
            Dim d As New Database(False, True)
            Using r As New StringReader(sb.ToString())
                d.Load(r)
            End Using
            d._fingerprint = "{" & Guid.NewGuid().ToString().ToUpperInvariant() & "}"
            Return d
        End Function

        ' Makes or redefines the block blockName from copies of the model space entities of dataBase (with what they use).
        Public Function Insert(blockName As String, dataBase As Database, preserveSourceDatabase As Boolean) As ObjectId
            Dim bt = TableOf(Of BlockTableRecord)()
            Dim blk = TryCast(bt.Lookup(blockName), BlockTableRecord)
            If blk Is Nothing Then
                blk = New BlockTableRecord() With {.Name = blockName}
                bt.Add(blk)
            End If
            For Each e In blk.Entities()
                Geo.Touch(e)
                e.Erase()
            Next
            For Each e In DirectCast(dataBase.ModelSpaceId.Target, BlockTableRecord).Entities()
                CloneEntity(e, blk)
            Next
            Return blk.ObjectId
        End Function

        ' Copies another database's objects here: entities into the block table record ownerId (with the layers,
        ' linetypes, styles and blocks they use), symbol table records into their table, where a taken name is kept
        ' (Ignore) or replaced (Replace; a block is always kept).
        Public Sub WblockCloneObjects(identifiers As ObjectIdCollection, ownerId As ObjectId, mapping As IdMapping, cloning As DuplicateRecordCloning, deferTranslation As Boolean)
            ' mapping is never filled and deferTranslation is ignored in this stub. AutoCAD
            ' records each source and clone id pair in the IdMapping. Any DuplicateRecordCloning
            ' value other than Replace, such as MangleName, keeps the existing record as Ignore
            ' would.
            For Each id As ObjectId In identifiers
                Dim r = TryCast(id.Target, SymbolTableRecord)
                If r IsNot Nothing Then CloneRecord(r, cloning = DuplicateRecordCloning.Replace) Else CloneEntity(DirectCast(id.Target, Entity), DirectCast(ownerId.Target, BlockTableRecord))
            Next
        End Sub

        Private Function CloneRecord(r As SymbolTableRecord, replace As Boolean) As ObjectId
            Dim tbl = {_blockTableId, _layerTableId, _textStyleTableId, _linetypeTableId, _dimStyleTableId, _regAppTableId, _ucsTableId, _viewTableId, _viewportTableId}.
                Select(Function(t) DirectCast(t.Target, SymbolTable)).First(Function(t) t.GetType() Is r._ownerId.Target.GetType())
            Dim old = tbl.Lookup(r._name), blk = TryCast(r, BlockTableRecord)
            If old IsNot Nothing AndAlso (Not replace OrElse blk IsNot Nothing) Then Return old.ObjectId
            If old IsNot Nothing Then Geo.Touch(old) : old.Erase()
            Dim c = Copied(r)
            If blk IsNot Nothing Then
                With DirectCast(c, BlockTableRecord) : ._entities = New List(Of ObjectId) : ._layoutId = ObjectId.Null : ._drawOrderTableId = ObjectId.Null : End With
            End If
            If TypeOf r Is LayerTableRecord Then CloneNamed(Of LinetypeTableRecord)(r._db, DirectCast(r, LayerTableRecord)._linetype)
            tbl.Add(c)
            If blk IsNot Nothing Then blk.Entities().ForEach(Sub(e) CloneEntity(e, DirectCast(c, BlockTableRecord)))
            Return c.ObjectId
        End Function

        Private Sub CloneNamed(Of T As SymbolTableRecord)(src As Database, name As String)
            Dim r = src.TableOf(Of T)().Lookup(name)
            If r IsNot Nothing Then CloneRecord(r, False)
        End Sub

        Private Sub CloneEntity(e As Entity, owner As BlockTableRecord)
            Dim c = Copied(e)
            owner.AppendEntity(c)
            Dim br = TryCast(e, BlockReference)
            If br Is Nothing Then Return
            For Each a In br._attributes.Select(Function(i) TryCast(i.Target, AttributeReference)).Where(Function(x) x IsNot Nothing AndAlso Not x._erased)
                DirectCast(c, BlockReference).AttributeCollection.AppendAttribute(Copied(a))
            Next
        End Sub

        ' A copy whose layer, linetype and record ids name records here (copied when missing); other outside ids are dropped.
        Private Function Copied(Of T As DBObject)(o As T) As T
            Dim c = DirectCast(o.Clone(), T), e = TryCast(o, Entity)
            If e IsNot Nothing Then CloneNamed(Of LayerTableRecord)(e._db, e._layer) : CloneNamed(Of LinetypeTableRecord)(e._db, e._linetype)
            For Each f In DbStore.KeptFields(c.GetType()).Where(Function(x) x.FieldType Is GetType(ObjectId))
                Dim id = DirectCast(f.GetValue(c), ObjectId)
                If id.IsNull OrElse id.Db Is Me Then Continue For
                Dim r = TryCast(id.Target, SymbolTableRecord)
                f.SetValue(c, If(r Is Nothing, ObjectId.Null, CloneRecord(r, False)))
            Next
            Return c
        End Function

        ' A copy of the whole drawing in a new database.
        Public Function Wblock() As Database
            Return Copy()
        End Function

        ' A new database whose model space holds the block's entities (moved so the block's base point is the origin).
        Public Function Wblock(blockId As ObjectId) As Database
            Dim d = Copy()
            Dim blk = TryCast(d.Resolve(blockId.H), BlockTableRecord)
            Dim ms = TryCast(d.ModelSpaceId.Target, BlockTableRecord)
            If blk Is Nothing OrElse ms Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eInvalidInput")
            If blk Is ms Then Return d
            For Each id In ms._entities
                Dim o = d.Resolve(id.H)
                If o IsNot Nothing Then d.Objects.Remove(id.H)
            Next
            ms._entities = New List(Of ObjectId)(blk._entities)
            Dim shift = Matrix3d.Displacement(blk._origin.GetVectorTo(Point3d.Origin))
            For Each id In ms._entities
                Dim e = TryCast(d.Resolve(id.H), Entity)
                If e Is Nothing Then Continue For
                e._ownerId = ms.ObjectId
                If blk._origin <> Point3d.Origin Then e.TransformBy(shift)
            Next
            blk._entities = New List(Of ObjectId)
            d._summary = New DatabaseSummaryInfoBuilder(_summary).ToDatabaseSummaryInfo()
            d.Filename = Nothing
            Return d
        End Function

        Friend Overrides Sub OnDispose()
            If Working Is Me Then Working = Nothing
        End Sub
    End Class

    Public Class TransactionManager
        <NotKept> Private ReadOnly _db As Database
        Friend ReadOnly Stack As New List(Of Transaction)

        Friend Sub New(db As Database)
            _db = db
        End Sub

        Friend ReadOnly Property Database As Database
            Get
                Return _db
            End Get
        End Property

        Public ReadOnly Property TopTransaction As Transaction
            Get
                Return If(Stack.Count = 0, Nothing, Stack(Stack.Count - 1))
            End Get
        End Property

        Public Function StartTransaction() As Transaction
            Dim t As New Transaction(Me, TopTransaction)
            Stack.Add(t)
            Return t
        End Function

        ' Ends a transaction; any still open inside it are aborted first.
        Friend Sub Finish(t As Transaction)
            Dim i = Stack.IndexOf(t)
            If i < 0 Then Return
            While Stack.Count > i + 1
                Stack(Stack.Count - 1).Abort()
            End While
            Stack.RemoveAt(i)
        End Sub
    End Class

    Public Class Transaction
        Inherits DisposableWrapper

        Private ReadOnly _tm As TransactionManager
        Private ReadOnly _parent As Transaction
        Private ReadOnly _snapshots As New Dictionary(Of Object, DBObject)(RefComparer.Instance)
        Private ReadOnly _order As New List(Of DBObject)
        Friend ReadOnly Undo As New List(Of Action)
        Private _done As Boolean

        Friend Sub New(tm As TransactionManager, parent As Transaction)
            _tm = tm
            _parent = parent
        End Sub

        ' Keeps the object's state as it was before this transaction first touched it.
        Friend Sub Track(o As DBObject)
            If _done OrElse o Is Nothing OrElse _snapshots.ContainsKey(o) Then Return
            _snapshots(o) = DbStore.Snapshot(o)
            _order.Add(o)
        End Sub

        ''' <summary>
        ''' mode is ignored in this stub, so an object opened ForRead is tracked and returned just
        ''' as one opened ForWrite. AutoCAD opens it only for reading or writing as asked.
        ''' </summary>
        Private Function Opened(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
            If _done Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.NoActiveTransactions, ErrorStatus), "eNoActiveTransactions")
            If id.IsNull Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.NullObjectId, ErrorStatus), "eNullObjectId")
            Dim o = id.Db.Open(id, openErased)
            Track(o)
            Return o
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return Opened(id, mode, False)
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
            Return Opened(id, mode, openErased)
        End Function

        ''' <summary>
        ''' forceOpenOnLockedLayer is ignored in this stub, so an entity on a locked layer opens for
        ''' write without error. AutoCAD throws eOnLockedLayer in that case unless this argument is
        ''' True.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean, forceOpenOnLockedLayer As Boolean) As DBObject
            Return Opened(id, mode, openErased)
        End Function

        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            If obj Is Nothing Then Throw New ArgumentNullException(NameOf(obj))
            If add AndAlso obj._db Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(DbErr.InvalidInput, ErrorStatus), "eNoDatabase")
            If add Then Track(obj)
        End Sub

        Public Sub Commit()
            If _done Then Return
            _done = True
            If _parent IsNot Nothing Then _parent.Merge(Me)
            _tm.Finish(Me)
        End Sub

        Private Sub Merge(child As Transaction)
            For Each o In child._order
                If Not _snapshots.ContainsKey(o) Then
                    _snapshots(o) = child._snapshots(o)
                    _order.Add(o)
                End If
            Next
            Undo.AddRange(child.Undo)
        End Sub

        Public Sub Abort()
            If _done Then Return
            _done = True
            For i = Undo.Count - 1 To 0 Step -1
                Undo(i)()
            Next
            For Each o In _order
                DbStore.CopyFields(_snapshots(o), o)
                o.OnLoaded()
            Next
            _tm.Finish(Me)
        End Sub

        ' An uncommitted transaction is aborted when disposed.
        Friend Overrides Sub OnDispose()
            If Not _done Then Abort()
        End Sub
    End Class

End Namespace
