' The CAD host stand-in: text, multiline text, its editor, leaders, tolerance frames and fields.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' This enum lacks the base-line, align and fit attachment points that AutoCAD defines
    ''' (BaseLeft and the rest). TopMid comes straight after BottomRight here.
    ''' </summary>
    Public Enum AttachmentPoint
        TopLeft = 1
        TopCenter = 2
        TopRight = 3
        MiddleLeft = 4
        MiddleCenter = 5
        MiddleRight = 6
        BottomLeft = 7
        BottomCenter = 8
        BottomRight = 9
        TopMid = 10
    End Enum

    ''' <summary>
    ''' Only four modes are defined here; AutoCAD also has TextAlign and TextFit.
    ''' </summary>
    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
        TextMid = 4
    End Enum

    ''' <summary>
    ''' AutoCAD also has TextBottom, which this stub does not define.
    ''' </summary>
    Public Enum TextVerticalMode
        TextBase = 0
        TextVerticalMid = 2
        TextTop = 3
    End Enum

    Public Enum ContentType
        BlockContent = 1
        MTextContent = 2
    End Enum

    Public Enum LeaderType
        SplineLeader = 2
    End Enum

    Public Enum FieldCodeFlags
        AddMarkers = 1
    End Enum

    Public Enum FormatOption
        FormatOptionNone = 0
        IgnoreMtextFormat = 1
    End Enum

    Public Enum ParseOption
        SetDefaultFormat = 1
    End Enum

    ' Text helpers shared by the annotation entities.
    Friend Module TextHelp
        ''' <summary>
        ''' All widths here are estimated as 0.6 of the text height per character, so every extent
        ''' built on this is approximate. AutoCAD measures the glyphs of the text style's font
        ''' instead.
        ''' </summary>
        Friend Const CharWidth As Double = 0.6

        ' The field value shown in place of an object's own text, if the object has a field.
        Friend Function FieldText(obj As DBObject, own As String) As String
            If obj.Database Is Nothing Then Return own
            Dim f As Field = TryCast(obj.GetField().Target, Field)
            If f Is Nothing OrElse f.IsErased Then Return own
            Return f.GetStringValue()
        End Function

        ' Drops the field so the current text stays as plain text.
        Friend Sub DetachField(obj As DBObject)
            If obj.ExtensionDictionary.IsNull OrElse obj.ExtensionDictionary.IsErased Then Return
            Dim ext As DBDictionary = TryCast(obj.ExtensionDictionary.GetObject(OpenMode.ForRead), DBDictionary)
            If ext Is Nothing Then Return
            Dim fdId As ObjectId = ext.Lookup("ACAD_FIELD")
            If fdId.IsNull OrElse fdId.IsErased Then Return
            Dim fd As DBDictionary = TryCast(fdId.GetObject(OpenMode.ForWrite), DBDictionary)
            If fd Is Nothing Then Return
            Dim fid As ObjectId = fd.Lookup("TEXT")
            If Not fid.IsNull AndAlso Not fid.IsErased Then fid.GetObject(OpenMode.ForWrite).Erase()
            fd.Remove("TEXT")
        End Sub

        ' Multiline text codes removed: \P becomes a line break, braces and format codes go.
        Friend Function PlainText(s As String) As String
            If String.IsNullOrEmpty(s) Then Return ""
            Dim sb As New Text.StringBuilder()
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                If c = "\"c AndAlso i + 1 < s.Length Then
                    Dim k As Char = s(i + 1)
                    Select Case k
                        Case "P"c : sb.Append(vbCrLf) : i += 2
                        Case "~"c : sb.Append(" "c) : i += 2
                        Case "\"c, "{"c, "}"c : sb.Append(k) : i += 2
                        Case "L"c, "l"c, "O"c, "o"c, "K"c, "k"c : i += 2
                        Case "S"c
                            Dim e As Integer = s.IndexOf(";"c, i)
                            If e < 0 Then e = s.Length - 1
                            sb.Append(s.Substring(i + 2, e - i - 2).Replace("^", "/").Replace("#", "/"))
                            i = e + 1
                        Case "f"c, "F"c, "H"c, "W"c, "Q"c, "T"c, "A"c, "C"c, "c"c, "p"c
                            Dim e As Integer = s.IndexOf(";"c, i)
                            i = If(e < 0, s.Length, e + 1)
                        Case Else : sb.Append(k) : i += 2
                    End Select
                ElseIf c = "{"c OrElse c = "}"c Then
                    i += 1
                Else
                    sb.Append(c) : i += 1
                End If
            End While
            Return sb.ToString()
        End Function

        ' Box corners (lower left, lower right, upper right, upper left) of a text box placed on a base point.
        Friend Function Box(basePt As Point3d, dirX As Vector3d, normal As Vector3d, x0 As Double, y0 As Double, w As Double, h As Double) As Point3d()
            Dim ux As Vector3d = If(dirX.IsZeroLength, Vector3d.XAxis, dirX.GetNormal())
            Dim n As Vector3d = If(normal.IsZeroLength, Vector3d.ZAxis, normal.GetNormal())
            Dim uy As Vector3d = n.CrossProduct(ux).GetNormal()
            Dim o As Point3d = basePt.Add(ux.MultiplyBy(x0)).Add(uy.MultiplyBy(y0))
            Return {o, o.Add(ux.MultiplyBy(w)), o.Add(ux.MultiplyBy(w)).Add(uy.MultiplyBy(h)), o.Add(uy.MultiplyBy(h))}
        End Function

        Friend Function ExtentsOf(pts As IEnumerable(Of Point3d)) As Extents3d
            Dim e As New Extents3d()
            For Each p In pts
                e.AddPoint(p)
            Next
            Return e
        End Function

        ' Rotation of a direction after a transform, measured in the XY plane.
        Friend Function RotatedAngle(angle As Double, m As Matrix3d) As Double
            Dim v As Vector3d = New Vector3d(Math.Cos(angle), Math.Sin(angle), 0).TransformBy(m)
            Dim a As Double = Math.Atan2(v.Y, v.X)
            If a < 0 Then a += 2 * Math.PI
            Return a
        End Function
    End Module

    Public Class DBText
        Inherits Entity

        Friend _text As String = ""
        Friend _position As Point3d
        Friend _alignment As Point3d
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _height As Double = 2.5
        Friend _rotation As Double
        Friend _widthFactor As Double = 1.0
        Friend _hMode As TextHorizontalMode = TextHorizontalMode.TextLeft
        Friend _vMode As TextVerticalMode = TextVerticalMode.TextBase
        Friend _styleId As ObjectId

        Public Sub New()
        End Sub

        Public Property TextString As String
            Get
                Return FieldText(Me, _text)
            End Get
            Set(value As String)
                _text = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' Setting Position or AlignmentPoint never moves the other one here. AutoCAD recomputes
        ''' Position from the alignment point for justified text when the alignment is adjusted.
        ''' </summary>
        Public Property Position As Point3d
            Get
                Return _position
            End Get
            Set(value As Point3d)
                _position = value
            End Set
        End Property

        ' Left-aligned base-line text has no alignment point of its own: it follows the position.
        Public Property AlignmentPoint As Point3d
            Get
                Return If(IsLeftBase, _position, _alignment)
            End Get
            Set(value As Point3d)
                _alignment = value
            End Set
        End Property

        Private ReadOnly Property IsLeftBase As Boolean
            Get
                Return _hMode = TextHorizontalMode.TextLeft AndAlso _vMode = TextVerticalMode.TextBase
            End Get
        End Property

        Public Property Normal As Vector3d
            Get
                Return _normal
            End Get
            Set(value As Vector3d)
                _normal = value.GetNormal()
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

        Public Property Rotation As Double
            Get
                Return _rotation
            End Get
            Set(value As Double)
                _rotation = value
            End Set
        End Property

        Public Property HorizontalMode As TextHorizontalMode
            Get
                Return _hMode
            End Get
            Set(value As TextHorizontalMode)
                _hMode = value
            End Set
        End Property

        Public Property VerticalMode As TextVerticalMode
            Get
                Return _vMode
            End Get
            Set(value As TextVerticalMode)
                _vMode = value
            End Set
        End Property

        ' The justification as an attachment point (base-line modes map to the bottom row).
        Public Property Justify As AttachmentPoint
            Get
                ' For base-line text AutoCAD reports its BaseLeft, BaseCenter or BaseRight points,
                ' which this stub lacks. Setting any bottom-row value here also gives TextBase.
                Dim col As Integer = If(_hMode = TextHorizontalMode.TextRight, 2, If(_hMode = TextHorizontalMode.TextLeft, 0, 1))
                Dim row As Integer = If(_vMode = TextVerticalMode.TextTop, 0, If(_vMode = TextVerticalMode.TextVerticalMid, 1, 2))
                Return CType(row * 3 + col + 1, AttachmentPoint)
            End Get
            Set(value As AttachmentPoint)
                If value = AttachmentPoint.TopMid Then value = AttachmentPoint.TopCenter
                Dim k As Integer = CInt(value) - 1
                _hMode = {TextHorizontalMode.TextLeft, TextHorizontalMode.TextCenter, TextHorizontalMode.TextRight}(k Mod 3)
                _vMode = {TextVerticalMode.TextTop, TextVerticalMode.TextVerticalMid, TextVerticalMode.TextBase}(k \ 3)
            End Set
        End Property

        Public Property TextStyleId As ObjectId
            Get
                Return _styleId
            End Get
            Set(value As ObjectId)
                _styleId = value
            End Set
        End Property

        Public Sub ConvertFieldToText()
            _text = TextString
            DetachField(Me)
        End Sub

        Friend ReadOnly Property EstimatedWidth As Double
            Get
                Return TextString.Length * _height * CharWidth * _widthFactor
            End Get
        End Property

        Friend Function Corners() As Point3d()
            Dim w As Double = EstimatedWidth
            Dim x0 As Double = 0, y0 As Double = 0
            Dim anchor As Point3d = If(IsLeftBase, _position, _alignment)
            Select Case _hMode
                Case TextHorizontalMode.TextCenter, TextHorizontalMode.TextMid : x0 = -w / 2
                Case TextHorizontalMode.TextRight : x0 = -w
            End Select
            Select Case _vMode
                Case TextVerticalMode.TextTop : y0 = -_height
                Case TextVerticalMode.TextVerticalMid : y0 = -_height / 2
            End Select
            If _hMode = TextHorizontalMode.TextMid AndAlso _vMode = TextVerticalMode.TextBase Then y0 = -_height / 2
            Dim dirX As New Vector3d(Math.Cos(_rotation), Math.Sin(_rotation), 0)
            Return Box(anchor, dirX, _normal, x0, y0, w, _height)
        End Function

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Return ExtentsOf(Corners())
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _rotation = RotatedAngle(_rotation, transform)
            _height *= transform.ScaleFactor
            MyBase.TransformBy(transform)
            _normal = _normal.GetNormal()
        End Sub

        Friend Overrides Function ListLines() As List(Of String)
            Return New List(Of String) From {"Text: " & TextString, "Position: " & _position.ToString(), "Height: " & _height, "Rotation: " & _rotation}
        End Function
    End Class

    Public Class MText
        Inherits Entity

        Friend _contents As String = ""
        Friend _location As Point3d
        Friend _direction As Vector3d = Vector3d.XAxis
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _textHeight As Double = 2.5
        Friend _width As Double
        Friend _attachment As AttachmentPoint = AttachmentPoint.TopLeft
        Friend _styleId As ObjectId

        Public Sub New()
        End Sub

        Public Property Contents As String
            Get
                Return FieldText(Me, _contents)
            End Get
            Set(value As String)
                _contents = If(value, "")
            End Set
        End Property

        ' The text without formatting codes.
        Public ReadOnly Property Text As String
            Get
                Return PlainText(Contents)
            End Get
        End Property

        Public Property Location As Point3d
            Get
                Return _location
            End Get
            Set(value As Point3d)
                _location = value
            End Set
        End Property

        Public Property Direction As Vector3d
            Get
                Return _direction.GetNormal()
            End Get
            Set(value As Vector3d)
                _direction = value.GetNormal()
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Dim d As Vector3d = Direction
                Dim a As Double = Math.Atan2(d.Y, d.X)
                If a < 0 Then a += 2 * Math.PI
                Return a
            End Get
            Set(value As Double)
                _direction = New Vector3d(Math.Cos(value), Math.Sin(value), 0)
            End Set
        End Property

        Public Property TextHeight As Double
            Get
                Return _textHeight
            End Get
            Set(value As Double)
                _textHeight = value
            End Set
        End Property

        ' The height the text is given (the same value as TextHeight here).
        Public Property Height As Double
            Get
                ' AutoCAD keeps Height as the defined height of the text box, separate from the
                ' character height that TextHeight holds.
                Return _textHeight
            End Get
            Set(value As Double)
                _textHeight = value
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

        Public Property Attachment As AttachmentPoint
            Get
                Return _attachment
            End Get
            Set(value As AttachmentPoint)
                _attachment = value
            End Set
        End Property

        Public Property TextStyleId As ObjectId
            Get
                Return _styleId
            End Get
            Set(value As ObjectId)
                _styleId = value
            End Set
        End Property

        ' The background mask: on or off, in the drawing's background colour, its border as a factor of the text height.
        Public Property BackgroundFill As Boolean
        Public Property UseBackgroundColor As Boolean
        Public Property BackgroundScaleFactor As Double = 1.5

        Private Function Lines() As String()
            Return Text.Split({vbCrLf}, StringSplitOptions.None)
        End Function

        ' Estimated from character count and height; a set width wraps long lines.
        Public ReadOnly Property ActualWidth As Double
            Get
                Dim w As Double = 0
                For Each l In Lines()
                    w = Math.Max(w, l.Length * _textHeight * CharWidth)
                Next
                If _width > 0 Then w = Math.Min(w, _width)
                Return w
            End Get
        End Property

        ''' <summary>
        ''' AutoCAD measures wrapped lines with the font. Here each line counts as length × height ×
        ''' CharWidth, and a line wider than a set width counts as the ceiling of that ratio. Line
        ''' pitch is 5/3 of the height, so two lines at height 2.5 give 2.5 × (1 + 5/3) ≈ 6.67.
        ''' </summary>
        Public ReadOnly Property ActualHeight As Double
            Get
                Dim n As Integer = 0
                For Each l In Lines()
                    Dim lw As Double = l.Length * _textHeight * CharWidth
                    n += If(_width > 0 AndAlso lw > _width, CInt(Math.Ceiling(lw / _width)), 1)
                Next
                Return _textHeight * (1 + (Math.Max(n, 1) - 1) * 5.0 / 3.0)
            End Get
        End Property

        Friend Function Corners() As Point3d()
            Dim w As Double = If(_width > 0, _width, ActualWidth), h As Double = ActualHeight
            Dim k As Integer = CInt(If(_attachment = AttachmentPoint.TopMid, AttachmentPoint.TopCenter, _attachment)) - 1
            Dim x0 As Double = -w * (k Mod 3) / 2.0
            Dim y0 As Double = -h + h * (k \ 3) / 2.0
            Return Box(_location, Direction, _normal, x0, y0, w, h)
        End Function

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Return ExtentsOf(Corners())
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim f As Double = transform.ScaleFactor
            MyBase.TransformBy(transform)
            _direction = _direction.GetNormal()
            _normal = _normal.GetNormal()
            _textHeight *= f
            _width *= f
        End Sub

        Public Sub ConvertFieldToText()
            _contents = Contents
            DetachField(Me)
        End Sub

        Friend Overrides Function ListLines() As List(Of String)
            Return New List(Of String) From {"Location: " & _location.ToString(), "Width: " & _width, "Text height: " & _textHeight, "Contents: " & Contents}
        End Function
    End Class

    ' Edits an MText's contents with formatting codes; Close(ExitSave) writes them back.
    Public Class TextEditor
        Public Enum ExitStatus
            ExitSave = 1
        End Enum

        Private ReadOnly _mtext As MText
        Friend Contents As String
        Private _selection As TextEditorSelection

        Private Sub New(m As MText)
            _mtext = m
            Contents = m._contents
        End Sub

        Public Shared Function CreateTextEditor(mtext As MText) As TextEditor
            If mtext Is Nothing Then Return Nothing
            Return New TextEditor(mtext)
        End Function

        Public Sub SelectAll()
            _selection = New TextEditorSelection(Me)
        End Sub

        Public ReadOnly Property Selection As TextEditorSelection
            Get
                Return _selection
            End Get
        End Property

        Public Sub Close(status As ExitStatus)
            If status = ExitStatus.ExitSave Then
                _mtext.UpgradeOpen()
                _mtext._contents = Contents
            End If
        End Sub
    End Class

    ' The whole text of an editor; setting a property wraps the text in the matching code.
    Public Class TextEditorSelection
        Private ReadOnly _ed As TextEditor
        Private _bold, _italic, _underline, _strike As Boolean
        Private _oblique As Double
        Private _widthScale As Double = 1.0

        Friend Sub New(ed As TextEditor)
            _ed = ed
            Dim c As String = ed.Contents
            _underline = c.StartsWith("\L")
            _strike = c.StartsWith("\K")
        End Sub

        Private Sub Wrap(code As String)
            _ed.Contents = "{" & code & _ed.Contents & "}"
        End Sub

        Public Property Bold As Boolean
            Get
                Return _bold
            End Get
            Set(value As Boolean)
                _bold = value
                Wrap("\f|b" & If(value, 1, 0) & "|i" & If(_italic, 1, 0) & ";")
            End Set
        End Property

        Public Property Italic As Boolean
            Get
                Return _italic
            End Get
            Set(value As Boolean)
                _italic = value
                Wrap("\f|b" & If(_bold, 1, 0) & "|i" & If(value, 1, 0) & ";")
            End Set
        End Property

        Public Property Underline As Boolean
            Get
                Return _underline
            End Get
            Set(value As Boolean)
                _underline = value
                Wrap(If(value, "\L", "\l"))
            End Set
        End Property

        Public Property Strikethrough As Boolean
            Get
                Return _strike
            End Get
            Set(value As Boolean)
                _strike = value
                Wrap(If(value, "\K", "\k"))
            End Set
        End Property

        Public Property ObliqueAngle As Double
            Get
                Return _oblique
            End Get
            Set(value As Double)
                _oblique = value
                Wrap("\Q" & value.ToString(Globalization.CultureInfo.InvariantCulture) & ";")
            End Set
        End Property

        Public Property WidthScale As Double
            Get
                Return _widthScale
            End Get
            Set(value As Double)
                _widthScale = value
                Wrap("\W" & value.ToString(Globalization.CultureInfo.InvariantCulture) & ";")
            End Set
        End Property

        Public Sub ChangeToUppercase()
            _ed.Contents = ChangeCase(_ed.Contents, True)
        End Sub

        Public Sub ChangeToLowercase()
            _ed.Contents = ChangeCase(_ed.Contents, False)
        End Sub

        Public Sub RemoveAllFormatting()
            _ed.Contents = PlainText(_ed.Contents).Replace(vbCrLf, "\P")
            _bold = False : _italic = False : _underline = False : _strike = False : _oblique = 0 : _widthScale = 1
        End Sub

        ' Changes the case of the text only, leaving formatting codes as they are.
        Private Shared Function ChangeCase(s As String, upper As Boolean) As String
            Dim sb As New Text.StringBuilder()
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                If c = "\"c AndAlso i + 1 < s.Length Then
                    Dim k As Char = s(i + 1)
                    If "fFHWQTACcpS".IndexOf(k) >= 0 Then
                        Dim e As Integer = s.IndexOf(";"c, i)
                        If e < 0 Then e = s.Length - 1
                        sb.Append(s, i, e - i + 1) : i = e + 1
                    Else
                        sb.Append(c).Append(k) : i += 2
                    End If
                Else
                    sb.Append(If(upper, Char.ToUpper(c), Char.ToLower(c))) : i += 1
                End If
            End While
            Return sb.ToString()
        End Function
    End Class

    ' A multileader: leader lines to a text or block content. The text is kept as plain values.
    Public Class MLeader
        Inherits Entity

        Friend _vertices As New List(Of Point3d)
        Friend _contentType As ContentType = ContentType.MTextContent
        Friend _leaderLineType As Integer = 1
        Friend _blockId As ObjectId
        Friend _blockPosition As Point3d
        Friend _attValues As New Dictionary(Of Long, String)
        Friend _text As String = ""
        Friend _textLocation As Point3d
        Friend _textDirection As Vector3d = Vector3d.XAxis
        Friend _textHeight As Double = 2.5
        Friend _textWidth As Double
        Friend _textAttachment As AttachmentPoint = AttachmentPoint.MiddleLeft
        Friend _textStyleId As ObjectId

        Public Sub New()
        End Sub

        ' The leader line: from the arrow head at point to the content (the text location or the block position).
        Public Function AddLeaderLine(point As Point3d) As Integer
            ' Each call replaces every vertex with one two-point line and returns 0. AutoCAD
            ' instead adds a new leader line per call and returns its index. The far end is the
            ' content position at the moment of the call, so set the text location or block
            ' position first.
            _vertices = New List(Of Point3d) From {point, If(_contentType = ContentType.BlockContent, _blockPosition, _textLocation)}
            Return 0
        End Function

        Public Property ContentType As ContentType
            Get
                Return _contentType
            End Get
            Set(value As ContentType)
                _contentType = value
            End Set
        End Property

        Public Property LeaderLineType As LeaderType
            Get
                Return CType(_leaderLineType, LeaderType)
            End Get
            Set(value As LeaderType)
                _leaderLineType = CInt(value)
            End Set
        End Property

        Public Property BlockContentId As ObjectId
            Get
                Return _blockId
            End Get
            Set(value As ObjectId)
                _blockId = value
                _contentType = ContentType.BlockContent
            End Set
        End Property

        ' A copy of the leader's text; assign it back to change the leader.
        Private _textMask, _textMaskBkg As Boolean, _textMaskFac As Double = 1.5

        Public Property MText As MText
            Get
                Dim m As New MText()
                m.SetPropertiesFrom(Me)
                m._contents = _text : m._location = _textLocation : m._direction = _textDirection
                m._textHeight = _textHeight : m._width = _textWidth : m._attachment = _textAttachment : m._styleId = _textStyleId
                m.BackgroundFill = _textMask : m.UseBackgroundColor = _textMaskBkg : m.BackgroundScaleFactor = _textMaskFac
                Return m
            End Get
            Set(value As MText)
                _text = value.Contents : _textLocation = value._location : _textDirection = value._direction
                _textHeight = value._textHeight : _textWidth = value._width : _textAttachment = value._attachment : _textStyleId = value._styleId
                _textMask = value.BackgroundFill : _textMaskBkg = value.UseBackgroundColor : _textMaskFac = value.BackgroundScaleFactor
                _contentType = ContentType.MTextContent
            End Set
        End Property

        ' The arrow-head end of the given leader line.
        Public Function GetFirstVertex(leaderLineIndex As Integer) As Point3d
            ' Only index 0 is accepted here because this stub keeps a single leader line. AutoCAD
            ' accepts the index of any leader line it holds.
            If leaderLineIndex <> 0 OrElse _vertices.Count = 0 Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidIndex, ErrorStatus), "eInvalidIndex")
            Return _vertices(0)
        End Function

        ' An attribute made from the block's definition, with the value this leader keeps for it.
        Public Function GetBlockAttribute(attdefId As ObjectId) As AttributeReference
            Dim def As AttributeDefinition = TryCast(attdefId.Target, AttributeDefinition)
            If def Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(StatusCode.InvalidInput, ErrorStatus), "eInvalidInput")
            Dim a As New AttributeReference()
            a.SetPropertiesFrom(def)
            a.Tag = def.Tag
            Dim v As String = Nothing
            a.TextString = If(_attValues.TryGetValue(attdefId.Handle.Value, v), v, def.TextString)
            a.Position = def.Position.Add(Point3d.Origin.GetVectorTo(_blockPosition))
            a.Height = def.Height
            Return a
        End Function

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            For i As Integer = 0 To _vertices.Count - 2
                segs.Add(CurveSeg.Line(_vertices(i), _vertices(i + 1)))
            Next
            Return segs
        End Function

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim e As New Extents3d()
                For Each p In _vertices
                    e.AddPoint(p)
                Next
                If _contentType = ContentType.MTextContent AndAlso _text <> "" Then
                    e.AddExtents(MText.GeometricExtents)
                Else
                    e.AddPoint(_blockPosition)
                End If
                Return e
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim f As Double = transform.ScaleFactor
            MyBase.TransformBy(transform)
            _textDirection = _textDirection.GetNormal()
            _textHeight *= f
            _textWidth *= f
        End Sub
    End Class

    ' A leader: a polyline of vertices, optionally tied to an annotation object.
    Public Class Leader
        Inherits Curve

        Friend _vertices As New List(Of Point3d)
        Friend _annotation As ObjectId
        Friend _normal As Vector3d = Vector3d.ZAxis

        Public Sub New()
        End Sub

        Public Function AppendVertex(pt As Point3d) As Boolean
            _vertices.Add(pt)
            Return True
        End Function

        Public ReadOnly Property NumVertices As Integer
            Get
                Return _vertices.Count
            End Get
        End Property

        Public Function VertexAt(index As Integer) As Point3d
            Return _vertices(index)
        End Function

        Public Property Annotation As ObjectId
            Get
                Return _annotation
            End Get
            Set(value As ObjectId)
                _annotation = value
            End Set
        End Property

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            For i As Integer = 0 To _vertices.Count - 2
                segs.Add(CurveSeg.Line(_vertices(i), _vertices(i + 1)))
            Next
            Return segs
        End Function

        Public Overrides Property StartPoint As Point3d
            Get
                Return If(_vertices.Count > 0, _vertices(0), Point3d.Origin)
            End Get
            Set(value As Point3d)
                If _vertices.Count = 0 Then _vertices.Add(value) Else _vertices(0) = value
            End Set
        End Property

        Public Overrides Property EndPoint As Point3d
            Get
                Return If(_vertices.Count > 0, _vertices(_vertices.Count - 1), Point3d.Origin)
            End Get
            Set(value As Point3d)
                If _vertices.Count = 0 Then _vertices.Add(value) Else _vertices(_vertices.Count - 1) = value
            End Set
        End Property
    End Class

    ' A geometric tolerance frame: its text and location.
    Public Class FeatureControlFrame
        Inherits Entity

        Friend _text As String = ""
        Friend _location As Point3d
        Friend _direction As Vector3d = Vector3d.XAxis
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _height As Double = 2.5

        ''' <summary>
        ''' The constructor is Friend here, while AutoCAD's FeatureControlFrame has public
        ''' constructors.
        ''' </summary>
        Friend Sub New()
        End Sub

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
            End Set
        End Property

        Public Property Location As Point3d
            Get
                Return _location
            End Get
            Set(value As Point3d)
                _location = value
            End Set
        End Property

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim w As Double = Math.Max(1, PlainText(_text).Length) * _height * CharWidth
                Return ExtentsOf(Box(_location, _direction, _normal, 0, -_height, w, 2 * _height))
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _height *= transform.ScaleFactor
            MyBase.TransformBy(transform)
            _direction = _direction.GetNormal()
        End Sub
    End Class

    ' A field: a code such as %<\AcVar Date>% or %<\AcObjProp Object(%<\_ObjId 123>%).Area>%, and the text it evaluates to.
    Public Class Field
        Inherits DBObject

        Friend _code As String = ""
        Friend _value As String
        Friend _evaluated As Boolean
        Friend _rawValue As Object
        <NotKept> Friend ParentField As Field
        <NotKept> Friend SpanStart As Integer
        <NotKept> Friend SpanLength As Integer
        <NotKept> Friend LastChildren As Field()

        ''' <summary>
        ''' The parameterless constructor is Friend here; AutoCAD's Field has a public one.
        ''' </summary>
        Friend Sub New()
        End Sub

        Public Sub New(value As String)
            _code = If(value, "")
        End Sub

        ' Object ids in a loaded or copied code are re-pointed to this drawing's objects with the same handles.
        Friend Overrides Sub OnLoaded()
            MyBase.OnLoaded()
            If _db Is Nothing Then Return
            _code = Text.RegularExpressions.Regex.Replace(_code, "\\_ObjId (\d+)",
                Function(m)
                    Dim n As Long
                    If Not Long.TryParse(m.Groups(1).Value, n) Then Return m.Value
                    Dim id As New ObjectId(New IntPtr(n))
                    If id.Db Is _db Then Return m.Value
                    Dim mine As New ObjectId(_db, n And &HFFFFFFFFL)
                    If mine.Target Is Nothing Then Return m.Value
                    Return "\_ObjId " & mine.OldId.ToString(Globalization.CultureInfo.InvariantCulture)
                End Function)
        End Sub

        Public Function GetFieldCode() As String
            Return _code
        End Function

        ''' <summary>
        ''' The flags are ignored and the stored code comes back unchanged. In AutoCAD the flags
        ''' change the form of the returned code.
        ''' </summary>
        Public Function GetFieldCode(flags As FieldCodeFlags) As String
            Return _code
        End Function

        Public Sub SetFieldCode(value As String)
            Dim oldLength As Integer = _code.Length
            UpgradeOpen()
            _code = If(value, "")
            _evaluated = False
            PutIntoParent(oldLength)
        End Sub

        ' Writes this child's code back into its parent's code (and so on up), shifting the later siblings.
        Private Sub PutIntoParent(oldLength As Integer)
            Dim p As Field = ParentField
            If p Is Nothing Then Return
            Dim parentOld As Integer = p._code.Length
            p.UpgradeOpen()
            p._code = p._code.Substring(0, SpanStart) & _code & p._code.Substring(SpanStart + oldLength)
            p._evaluated = False
            Dim delta As Integer = _code.Length - oldLength
            If p.LastChildren IsNot Nothing Then
                For Each sib In p.LastChildren
                    If sib IsNot Me AndAlso sib.SpanStart > SpanStart Then sib.SpanStart += delta
                Next
            End If
            SpanLength = _code.Length
            p.PutIntoParent(parentOld)
        End Sub

        ' The value the last Evaluate gave (a number for object properties, text otherwise); Nothing before that or for a bare object id.
        Public ReadOnly Property Value As Object
            Get
                If Not _evaluated Then Return Nothing
                Return _rawValue
            End Get
        End Property

        Public Sub Evaluate()
            Dim raw As Object = Nothing
            Dim root As Field = Me
            While root.ParentField IsNot Nothing
                root = root.ParentField
            End While
            _value = FieldEval.Evaluate(_code, root.Database, raw)
            _rawValue = raw
            _evaluated = True
            If ParentField IsNot Nothing Then ParentField.Evaluate()
        End Sub

        Public Function GetStringValue() As String
            If Not _evaluated Then Evaluate()
            Return _value
        End Function

        ' The fields nested inside this field's code, each tied back to this one.
        Public Function GetChildren() As Field()
            Dim list As New List(Of Field)
            Dim inner As Integer = If(_code.StartsWith("%<"), 2, 0)
            Dim stopAt As Integer = If(inner = 2 AndAlso _code.EndsWith(">%"), _code.Length - 2, _code.Length)
            Dim i As Integer = inner
            While i < stopAt
                Dim s As Integer = _code.IndexOf("%<", i, StringComparison.Ordinal)
                If s < 0 OrElse s >= stopAt Then Exit While
                Dim e As Integer = FieldEval.MatchEnd(_code, s)
                If e < 0 Then Exit While
                Dim c As New Field(_code.Substring(s, e - s)) With {.ParentField = Me, .SpanStart = s, .SpanLength = e - s}
                list.Add(c)
                i = e
            End While
            LastChildren = list.ToArray()
            Return LastChildren
        End Function
    End Class

    ' Evaluates field codes.
    Friend Module FieldEval
        ''' <summary>
        ''' AutoCAD also shows #### for a field it cannot evaluate. Here #### also results for every
        ''' field kind other than \AcVar, \AcObjProp, \AcExpr and \_ObjId, such as \AcDiesel, which
        ''' AutoCAD does evaluate.
        ''' </summary>
        Friend Const Unknown As String = "####"

        ' Index just past the ">%" that closes the field opened at s.
        Friend Function MatchEnd(code As String, s As Integer) As Integer
            Dim depth As Integer = 0
            Dim i As Integer = s
            While i < code.Length - 1
                If code(i) = "%"c AndAlso code(i + 1) = "<"c Then
                    depth += 1 : i += 2
                ElseIf code(i) = ">"c AndAlso code(i + 1) = "%"c Then
                    depth -= 1 : i += 2
                    If depth = 0 Then Return i
                Else
                    i += 1
                End If
            End While
            Return -1
        End Function

        ' Text with every field in it replaced by its value.
        Friend Function Evaluate(code As String, db As Database, ByRef raw As Object) As String
            raw = Nothing
            If code.StartsWith("%<") AndAlso MatchEnd(code, 0) = code.Length Then
                Return EvalOne(code.Substring(2, code.Length - 4), db, raw)
            End If
            Dim sb As New Text.StringBuilder()
            Dim i As Integer = 0
            While i < code.Length
                Dim s As Integer = code.IndexOf("%<", i, StringComparison.Ordinal)
                Dim e As Integer = If(s < 0, -1, MatchEnd(code, s))
                If s < 0 OrElse e < 0 Then
                    sb.Append(code.Substring(i)) : Exit While
                End If
                sb.Append(code, i, s - i)
                Dim r As Object = Nothing
                sb.Append(EvalOne(code.Substring(s + 2, e - s - 4), db, r))
                i = e
            End While
            raw = sb.ToString()
            Return sb.ToString()
        End Function

        Private Function EvalOne(body As String, db As Database, ByRef raw As Object) As String
            raw = Nothing
            Try
                Dim fmt As String = ""
                Dim fpos As Integer = LastTopLevel(body, "\f ")
                If fpos >= 0 Then
                    fmt = body.Substring(fpos + 3).Trim().Trim(""""c)
                    body = body.Substring(0, fpos).TrimEnd()
                End If
                If body.StartsWith("\_ObjId ") Then Return body.Substring(8).Trim()
                If body.StartsWith("\AcVar ") Then
                    raw = VarValue(body.Substring(7).Trim(), db)
                ElseIf body.StartsWith("\AcObjProp ") Then
                    raw = ObjProp(body.Substring(11).Trim(), db)
                ElseIf body.StartsWith("\AcExpr ") Then
                    Dim r As Object = Nothing
                    Dim expr As String = Evaluate(body.Substring(8).Trim(), db, r)
                    raw = New ExprParser(expr).Parse()
                Else
                    Return Unknown
                End If
                If raw Is Nothing Then Return Unknown
                Return FormatValue(raw, fmt)
            Catch ex As System.Exception
                raw = Nothing
                Return Unknown
            End Try
        End Function

        Private Function LastTopLevel(body As String, token As String) As Integer
            Dim depth As Integer = 0
            Dim found As Integer = -1
            For i As Integer = 0 To body.Length - 1
                If i < body.Length - 1 AndAlso body(i) = "%"c AndAlso body(i + 1) = "<"c Then depth += 1
                If i < body.Length - 1 AndAlso body(i) = ">"c AndAlso body(i + 1) = "%"c Then depth -= 1
                If depth = 0 AndAlso String.CompareOrdinal(body, i, token, 0, token.Length) = 0 Then found = i
            Next
            Return found
        End Function

        Private Function VarValue(name As String, db As Database) As Object
            Select Case name.ToLowerInvariant()
                Case "date" : Return DateTime.Now
                Case "login" : Return Environment.UserName
                Case Else
                    If name.StartsWith("CustomDP.", StringComparison.OrdinalIgnoreCase) AndAlso db IsNot Nothing Then
                        Dim key As String = name.Substring(9)
                        Dim b As New DatabaseSummaryInfoBuilder(db.SummaryInfo)
                        Dim t As IDictionary = b.CustomPropertyTable
                        For Each k As Object In t.Keys
                            If String.Equals(CStr(k), key, StringComparison.OrdinalIgnoreCase) Then Return CStr(t(k))
                        Next
                        Return Nothing
                    End If
                    Return Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable(name)
            End Select
        End Function

        ' Object(%<\_ObjId n>%).Property[.Property]
        Private Function ObjProp(body As String, db As Database) As Object
            Dim open As Integer = body.IndexOf("(")
            Dim close As Integer = body.LastIndexOf(")")
            If Not body.StartsWith("Object(") OrElse close < open Then Return Nothing
            Dim inner As String = body.Substring(open + 1, close - open - 1).Trim()
            If inner.StartsWith("%<\_ObjId ") Then inner = inner.Substring(10, inner.Length - 12)
            Dim id As New ObjectId(New IntPtr(Long.Parse(inner.Trim(), Globalization.CultureInfo.InvariantCulture)))
            Dim target As Object = id.Target
            If target Is Nothing OrElse id.IsErased Then Return Nothing
            For Each p In body.Substring(close + 1).TrimStart("."c).Split("."c)
                If p = "" Then Continue For
                Dim pi As Reflection.PropertyInfo = target.GetType().GetProperty(p, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                ' An MText's TextString (the host's own property name) is its plain text.
                If pi Is Nothing AndAlso TypeOf target Is MText AndAlso p.Equals("TextString", StringComparison.OrdinalIgnoreCase) Then pi = GetType(MText).GetProperty("Text")
                If pi Is Nothing Then Return Nothing
                target = pi.GetValue(target, Nothing)
                If target Is Nothing Then Return Nothing
            Next
            Return target
        End Function

        ' Formats: %prN precision, %ct8[f] conversion factor, %tcN case (1 upper, 2 lower); dates take a .NET pattern.
        Friend Function FormatValue(v As Object, fmt As String) As String
            ' Only the precision, conversion and case codes are read here; any other AutoCAD
            ' format code in fmt is ignored. Numbers and points are therefore written with
            ' invariant-culture defaults.
            Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            If TypeOf v Is DateTime Then
                Return DirectCast(v, DateTime).ToString(If(fmt = "", "d", fmt))
            End If
            Dim s As String
            If TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Long OrElse TypeOf v Is Decimal Then
                Dim d As Double = Convert.ToDouble(v)
                Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(fmt, "%ct8\[([^\]]+)\]")
                If m.Success Then d *= Double.Parse(m.Groups(1).Value, inv)
                m = Text.RegularExpressions.Regex.Match(fmt, "%pr(\d+)")
                s = If(m.Success, d.ToString("F" & m.Groups(1).Value, inv), d.ToString(inv))
            ElseIf TypeOf v Is Point3d Then
                Dim p As Point3d = DirectCast(v, Point3d)
                Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(fmt, "%pr(\d+)")
                Dim f As String = If(m.Success, "F" & m.Groups(1).Value, "G")
                s = p.X.ToString(f, inv) & "," & p.Y.ToString(f, inv) & "," & p.Z.ToString(f, inv)
            Else
                s = Convert.ToString(v, inv)
            End If
            If fmt.Contains("%tc1") Then s = s.ToUpperInvariant()
            If fmt.Contains("%tc2") Then s = s.ToLowerInvariant()
            Return s
        End Function

        ' + - * / ^ and parentheses over numbers.
        Private Class ExprParser
            Private ReadOnly _s As String
            Private _i As Integer

            Friend Sub New(s As String)
                _s = s.Replace(" ", "")
            End Sub

            Friend Function Parse() As Double
                Dim v As Double = Sum()
                If _i <> _s.Length Then Throw New FormatException()
                Return v
            End Function

            Private Function Sum() As Double
                Dim v As Double = Product()
                While _i < _s.Length AndAlso (_s(_i) = "+"c OrElse _s(_i) = "-"c)
                    Dim op As Char = _s(_i) : _i += 1
                    Dim r As Double = Product()
                    v = If(op = "+"c, v + r, v - r)
                End While
                Return v
            End Function

            Private Function Product() As Double
                Dim v As Double = Power()
                While _i < _s.Length AndAlso (_s(_i) = "*"c OrElse _s(_i) = "/"c)
                    Dim op As Char = _s(_i) : _i += 1
                    Dim r As Double = Power()
                    v = If(op = "*"c, v * r, v / r)
                End While
                Return v
            End Function

            Private Function Power() As Double
                Dim v As Double = Unary()
                If _i < _s.Length AndAlso _s(_i) = "^"c Then
                    _i += 1
                    v = Math.Pow(v, Power())
                End If
                Return v
            End Function

            Private Function Unary() As Double
                If _i < _s.Length AndAlso _s(_i) = "-"c Then _i += 1 : Return -Unary()
                If _i < _s.Length AndAlso _s(_i) = "+"c Then _i += 1 : Return Unary()
                If _i < _s.Length AndAlso _s(_i) = "("c Then
                    _i += 1
                    Dim v As Double = Sum()
                    If _i >= _s.Length OrElse _s(_i) <> ")"c Then Throw New FormatException()
                    _i += 1
                    Return v
                End If
                Dim st As Integer = _i
                While _i < _s.Length AndAlso (Char.IsDigit(_s(_i)) OrElse _s(_i) = "."c OrElse _s(_i) = "E"c OrElse _s(_i) = "e"c OrElse
                      ((_s(_i) = "-"c OrElse _s(_i) = "+"c) AndAlso _i > st AndAlso (_s(_i - 1) = "E"c OrElse _s(_i - 1) = "e"c)))
                    _i += 1
                End While
                Return Double.Parse(_s.Substring(st, _i - st), Globalization.CultureInfo.InvariantCulture)
            End Function
        End Class
    End Module

End Namespace
