' The CAD host stand-in: dimensions, their defining points, measurement and text.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ' A dimension: defining points (in the subclasses), a measured value and its text.
    Public MustInherit Class Dimension
        Inherits Entity

        Friend _text As String = ""
        Friend _textPosition As Point3d
        Friend _textRotation As Double
        Friend _normal As Vector3d = Vector3d.ZAxis
        Friend _elevation As Double
        Friend _textHeight As Double = 2.5
        Friend _sd1, _sd2, _se1, _se2, _tih, _toh As Boolean
        Friend _tad As Integer
        Friend _styleId As ObjectId
        Friend _dimBlockId As ObjectId

        Friend Sub New()
        End Sub

        ' The dimension's block of graphics "*D<handle>": here only its text, as an MText, made on first use.
        Public ReadOnly Property DimBlockId As ObjectId
            Get
                Dim blk As BlockTableRecord = TryCast(_dimBlockId.Target, BlockTableRecord)
                If _db IsNot Nothing AndAlso (blk Is Nothing OrElse blk._erased OrElse blk._name <> "*D" & _handle.ToString("X")) Then
                    blk = New BlockTableRecord() With {.Name = "*D" & _handle.ToString("X")}
                    _db.TableOf(Of BlockTableRecord)().Add(blk)
                    Dim m As New MText() With {._contents = DisplayText, ._location = _textPosition, ._textHeight = _textHeight, ._normal = _normal, ._attachment = AttachmentPoint.MiddleCenter}
                    m._direction = New Vector3d(Math.Cos(_textRotation), Math.Sin(_textRotation), 0)
                    m.SetPropertiesFrom(Me)
                    blk.AppendEntity(m)
                    Geo.Touch(Me)
                    _dimBlockId = blk.ObjectId
                End If
                Return _dimBlockId
            End Get
        End Property

        ' The name of the dimension's style, "" when it has none.
        Public ReadOnly Property DimensionStyleName As String
            Get
                Dim rec = TryCast(_styleId.Target, SymbolTableRecord)
                Return If(rec Is Nothing, "", rec.Name)
            End Get
        End Property

        ' The measured value (a length, or an angle in radians).
        Friend MustOverride ReadOnly Property Measurement As Double

        Friend Overridable ReadOnly Property IsAngular As Boolean
            Get
                Return False
            End Get
        End Property

        ' "" or "<>" shows the measurement; "<>" inside other text is replaced by it.
        Public Property DimensionText As String
            Get
                Return TextHelp.FieldText(Me, _text)
            End Get
            Set(value As String)
                _text = If(value, "")
            End Set
        End Property

        Friend ReadOnly Property DisplayText As String
            Get
                Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                ' Numbers are always formatted with up to four decimals in the invariant culture,
                ' and angles are converted to degrees. AutoCAD instead formats the measurement
                ' from the dimension style's settings, such as units, precision and suffixes.
                Dim m As String = If(IsAngular, (Measurement * 180 / Math.PI).ToString("0.####", inv) & "°", Measurement.ToString("0.####", inv))
                Dim t As String = DimensionText
                If t = "" Then Return m
                Return t.Replace("<>", m)
            End Get
        End Property

        Public Sub RemoveTextField()
            _text = DimensionText
            TextHelp.DetachField(Me)
        End Sub

        Public Property TextPosition As Point3d
            Get
                Return _textPosition
            End Get
            Set(value As Point3d)
                _textPosition = value
            End Set
        End Property

        Public Property TextRotation As Double
            Get
                Return _textRotation
            End Get
            Set(value As Double)
                _textRotation = value
            End Set
        End Property

        Public Property Elevation As Double
            Get
                Return _elevation
            End Get
            Set(value As Double)
                _elevation = value
            End Set
        End Property

        ''' <summary>
        ''' The suppression and text-placement flags (Dimsd1 through Dimtad) are only stored here
        ''' and change nothing that is drawn or measured. In AutoCAD they override the style and
        ''' alter the dimension's graphics.
        ''' </summary>
        Public Property Dimsd1 As Boolean
            Get
                Return _sd1
            End Get
            Set(value As Boolean)
                _sd1 = value
            End Set
        End Property

        Public Property Dimsd2 As Boolean
            Get
                Return _sd2
            End Get
            Set(value As Boolean)
                _sd2 = value
            End Set
        End Property

        Public Property Dimse1 As Boolean
            Get
                Return _se1
            End Get
            Set(value As Boolean)
                _se1 = value
            End Set
        End Property

        Public Property Dimse2 As Boolean
            Get
                Return _se2
            End Get
            Set(value As Boolean)
                _se2 = value
            End Set
        End Property

        Public Property Dimtih As Boolean
            Get
                Return _tih
            End Get
            Set(value As Boolean)
                _tih = value
            End Set
        End Property

        Public Property Dimtoh As Boolean
            Get
                Return _toh
            End Get
            Set(value As Boolean)
                _toh = value
            End Set
        End Property

        Public Property Dimtad As Integer
            Get
                Return _tad
            End Get
            Set(value As Integer)
                _tad = value
            End Set
        End Property

        ' The defining points plus the text box around the text position.
        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim e As New Extents3d()
                For Each p In DefiningPoints()
                    e.AddPoint(p)
                Next
                ' The text width is estimated from the character count times height times a fixed
                ' factor. AutoCAD takes extents from the real drawn graphics, including arrows and
                ' dimension lines.
                Dim w As Double = DisplayText.Length * _textHeight * TextHelp.CharWidth
                For Each p In TextHelp.Box(_textPosition, New Vector3d(Math.Cos(_textRotation), Math.Sin(_textRotation), 0), _normal, -w / 2, -_textHeight / 2, w, _textHeight)
                    e.AddPoint(p)
                Next
                Return e
            End Get
        End Property

        Friend MustOverride Function DefiningPoints() As Point3d()

        Friend Overrides Function GetSegments() As List(Of CurveSeg)
            Return LineSegs(DefiningPoints())
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _textRotation = TextHelp.RotatedAngle(_textRotation, transform)
            _textHeight *= transform.ScaleFactor
            MyBase.TransformBy(transform)
            _normal = _normal.GetNormal()
        End Sub

        Friend Overrides Function ListLines() As List(Of String)
            Return New List(Of String) From {"Measurement: " & DisplayText, "Text position: " & _textPosition.ToString()}
        End Function
    End Class

    Public Class AlignedDimension
        Inherits Dimension

        Friend _x1, _x2, _dimLine As Point3d

        Friend Sub New()
        End Sub

        Public Sub New(xLine1Point As Point3d, xLine2Point As Point3d, dimLinePoint As Point3d, dimText As String, dimStyle As ObjectId)
            _x1 = xLine1Point : _x2 = xLine2Point : _dimLine = dimLinePoint : _text = If(dimText, "") : _styleId = dimStyle
        End Sub

        Public Property XLine1Point As Point3d
            Get
                Return _x1
            End Get
            Set(value As Point3d)
                _x1 = value
            End Set
        End Property

        Public Property XLine2Point As Point3d
            Get
                Return _x2
            End Get
            Set(value As Point3d)
                _x2 = value
            End Set
        End Property

        Public Property DimLinePoint As Point3d
            Get
                Return _dimLine
            End Get
            Set(value As Point3d)
                _dimLine = value
            End Set
        End Property

        Friend Overrides ReadOnly Property Measurement As Double
            Get
                Return _x1.DistanceTo(_x2)
            End Get
        End Property

        Friend Overrides Function DefiningPoints() As Point3d()
            Return {_x1, _x2, _dimLine}
        End Function
    End Class

    ' Measures along the direction of its rotation.
    Public Class RotatedDimension
        Inherits Dimension

        Friend _x1, _x2, _dimLine As Point3d
        Friend _rotation As Double

        ''' <summary>
        ''' Unlike AutoCAD, which has a public constructor taking rotation, three points, text and
        ''' style, this stub's only constructor is Friend. Other classes here have the same gap,
        ''' apart from AlignedDimension and OrdinateDimension.
        ''' </summary>
        Friend Sub New()
        End Sub

        Public Property XLine1Point As Point3d
            Get
                Return _x1
            End Get
            Set(value As Point3d)
                _x1 = value
            End Set
        End Property

        Public Property XLine2Point As Point3d
            Get
                Return _x2
            End Get
            Set(value As Point3d)
                _x2 = value
            End Set
        End Property

        Public Property DimLinePoint As Point3d
            Get
                Return _dimLine
            End Get
            Set(value As Point3d)
                _dimLine = value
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

        Friend Overrides ReadOnly Property Measurement As Double
            Get
                Return Math.Abs(_x1.GetVectorTo(_x2).DotProduct(New Vector3d(Math.Cos(_rotation), Math.Sin(_rotation), 0)))
            End Get
        End Property

        Friend Overrides Function DefiningPoints() As Point3d()
            Return {_x1, _x2, _dimLine}
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            _rotation = TextHelp.RotatedAngle(_rotation, transform)
            MyBase.TransformBy(transform)
        End Sub
    End Class

    ' Measures the length of an arc.
    Public Class ArcDimension
        Inherits Dimension

        Friend _arcPoint, _center, _leader1, _leader2, _x1, _x2 As Point3d

        Friend Sub New()
        End Sub

        Public Property ArcPoint As Point3d
            Get
                Return _arcPoint
            End Get
            Set(value As Point3d)
                _arcPoint = value
            End Set
        End Property

        Public Property CenterPoint As Point3d
            Get
                Return _center
            End Get
            Set(value As Point3d)
                _center = value
            End Set
        End Property

        Public Property Leader1Point As Point3d
            Get
                Return _leader1
            End Get
            Set(value As Point3d)
                _leader1 = value
            End Set
        End Property

        Public Property Leader2Point As Point3d
            Get
                Return _leader2
            End Get
            Set(value As Point3d)
                _leader2 = value
            End Set
        End Property

        Public Property XLine1Point As Point3d
            Get
                Return _x1
            End Get
            Set(value As Point3d)
                _x1 = value
            End Set
        End Property

        Public Property XLine2Point As Point3d
            Get
                Return _x2
            End Get
            Set(value As Point3d)
                _x2 = value
            End Set
        End Property

        Friend Overrides ReadOnly Property Measurement As Double
            Get
                ' The radius comes from XLine1Point only, and the arc point is ignored. GetAngleTo
                ' never exceeds pi, so the result is always the shorter sweep. For example, with
                ' radius 10 and extension points at 0° and 270°, the result is 10 × pi/2 ≈ 15.708,
                ' even when the arc runs the long way. AutoCAD measures the actual dimensioned
                ' arc.
                Dim a As Vector3d = _center.GetVectorTo(_x1), b As Vector3d = _center.GetVectorTo(_x2)
                Return a.Length * a.GetAngleTo(b)
            End Get
        End Property

        Friend Overrides Function DefiningPoints() As Point3d()
            Return {_x1, _arcPoint, _x2}
        End Function
    End Class

    Public Class DiametricDimension
        Inherits Dimension

        Friend _chord, _farChord As Point3d

        Friend Sub New()
        End Sub

        Public Property ChordPoint As Point3d
            Get
                Return _chord
            End Get
            Set(value As Point3d)
                _chord = value
            End Set
        End Property

        Public Property FarChordPoint As Point3d
            Get
                Return _farChord
            End Get
            Set(value As Point3d)
                _farChord = value
            End Set
        End Property

        Friend Overrides ReadOnly Property Measurement As Double
            Get
                Return _chord.DistanceTo(_farChord)
            End Get
        End Property

        Friend Overrides Function DefiningPoints() As Point3d()
            Return {_chord, _farChord}
        End Function
    End Class

    Public Class RadialDimension
        Inherits Dimension

        Friend _center, _chord As Point3d

        Friend Sub New()
        End Sub

        Public Property Center As Point3d
            Get
                Return _center
            End Get
            Set(value As Point3d)
                _center = value
            End Set
        End Property

        Public Property ChordPoint As Point3d
            Get
                Return _chord
            End Get
            Set(value As Point3d)
                _chord = value
            End Set
        End Property

        Friend Overrides ReadOnly Property Measurement As Double
            Get
                Return _center.DistanceTo(_chord)
            End Get
        End Property

        Friend Overrides Function DefiningPoints() As Point3d()
            Return {_center, _chord}
        End Function
    End Class

    ' A jogged radius dimension.
    Public Class RadialDimensionLarge
        Inherits Dimension

        Friend _center, _chord, _jog As Point3d

        Friend Sub New()
        End Sub

        Public Property Center As Point3d
            Get
                Return _center
            End Get
            Set(value As Point3d)
                _center = value
            End Set
        End Property

        Public Property ChordPoint As Point3d
            Get
                Return _chord
            End Get
            Set(value As Point3d)
                _chord = value
            End Set
        End Property

        Public Property JogPoint As Point3d
            Get
                Return _jog
            End Get
            Set(value As Point3d)
                _jog = value
            End Set
        End Property

        Friend Overrides ReadOnly Property Measurement As Double
            Get
                Return _center.DistanceTo(_chord)
            End Get
        End Property

        Friend Overrides Function DefiningPoints() As Point3d()
            Return {_chord, _jog}
        End Function
    End Class

    ' The angle between two lines.
    Public Class LineAngularDimension2
        Inherits Dimension

        Friend _arcPoint, _x1s, _x1e, _x2s, _x2e As Point3d

        Friend Sub New()
        End Sub

        Public Property ArcPoint As Point3d
            Get
                Return _arcPoint
            End Get
            Set(value As Point3d)
                _arcPoint = value
            End Set
        End Property

        Public Property XLine1Start As Point3d
            Get
                Return _x1s
            End Get
            Set(value As Point3d)
                _x1s = value
            End Set
        End Property

        Public Property XLine1End As Point3d
            Get
                Return _x1e
            End Get
            Set(value As Point3d)
                _x1e = value
            End Set
        End Property

        Public Property XLine2Start As Point3d
            Get
                Return _x2s
            End Get
            Set(value As Point3d)
                _x2s = value
            End Set
        End Property

        Public Property XLine2End As Point3d
            Get
                Return _x2e
            End Get
            Set(value As Point3d)
                _x2e = value
            End Set
        End Property

        Friend Overrides ReadOnly Property IsAngular As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Overrides ReadOnly Property Measurement As Double
            Get
                ' ArcPoint is ignored. The result is the angle between the two directed lines, so
                ' reversing one line's start and end gives the supplementary angle. In AutoCAD the
                ' arc point picks which angle is measured.
                Return _x1s.GetVectorTo(_x1e).GetAngleTo(_x2s.GetVectorTo(_x2e))
            End Get
        End Property

        Friend Overrides Function DefiningPoints() As Point3d()
            Return {_x1s, _x1e, _arcPoint, _x2e, _x2s}
        End Function
    End Class

    ' The angle at a vertex between two points.
    Public Class Point3AngularDimension
        Inherits Dimension

        Friend _arcPoint, _center, _x1, _x2 As Point3d

        Friend Sub New()
        End Sub

        Public Property ArcPoint As Point3d
            Get
                Return _arcPoint
            End Get
            Set(value As Point3d)
                _arcPoint = value
            End Set
        End Property

        Public Property CenterPoint As Point3d
            Get
                Return _center
            End Get
            Set(value As Point3d)
                _center = value
            End Set
        End Property

        Public Property XLine1Point As Point3d
            Get
                Return _x1
            End Get
            Set(value As Point3d)
                _x1 = value
            End Set
        End Property

        Public Property XLine2Point As Point3d
            Get
                Return _x2
            End Get
            Set(value As Point3d)
                _x2 = value
            End Set
        End Property

        Friend Overrides ReadOnly Property IsAngular As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Overrides ReadOnly Property Measurement As Double
            Get
                ' ArcPoint is ignored, and the result is never more than pi. AutoCAD uses the arc
                ' point to choose the side that is measured.
                Return _center.GetVectorTo(_x1).GetAngleTo(_center.GetVectorTo(_x2))
            End Get
        End Property

        Friend Overrides Function DefiningPoints() As Point3d()
            Return {_x1, _center, _x2, _arcPoint}
        End Function
    End Class

    ' The X or Y distance of a feature from an origin.
    Public Class OrdinateDimension
        Inherits Dimension

        Friend _origin, _defining, _leaderEnd As Point3d
        Friend _usingXAxis As Boolean = True

        Friend Sub New()
        End Sub

        Public Sub New(useXAxis As Boolean, definingPoint As Point3d, leaderEndPoint As Point3d, dimText As String, dimStyle As ObjectId)
            _usingXAxis = useXAxis : _defining = definingPoint : _leaderEnd = leaderEndPoint : _text = If(dimText, "") : _styleId = dimStyle
        End Sub

        Public Property Origin As Point3d
            Get
                Return _origin
            End Get
            Set(value As Point3d)
                _origin = value
            End Set
        End Property

        Public Property DefiningPoint As Point3d
            Get
                Return _defining
            End Get
            Set(value As Point3d)
                _defining = value
            End Set
        End Property

        Public Property LeaderEndPoint As Point3d
            Get
                Return _leaderEnd
            End Get
            Set(value As Point3d)
                _leaderEnd = value
            End Set
        End Property

        Friend Overrides ReadOnly Property Measurement As Double
            Get
                Dim v As Vector3d = _origin.GetVectorTo(_defining)
                Return Math.Abs(If(_usingXAxis, v.X, v.Y))
            End Get
        End Property

        Friend Overrides Function DefiningPoints() As Point3d()
            Return {_defining, _leaderEnd}
        End Function
    End Class

End Namespace
