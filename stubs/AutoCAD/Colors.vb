' The CAD host stand-in: colours by index or true colour.
Namespace Autodesk.AutoCAD.Colors

    Public Enum ColorMethod
        ByAci = 0
    End Enum

    Public NotInheritable Class Color
        Private ReadOnly _index As Short
        Private ReadOnly _rgb As Integer
        Private ReadOnly _true As Boolean

        Private Shared ReadOnly Names As String() = {"BYBLOCK", "red", "yellow", "green", "cyan", "blue", "magenta", "white"}

        Private Sub New(index As Short, rgb As Integer, isTrue As Boolean)
            _index = index : _rgb = rgb : _true = isTrue
        End Sub

        Friend Shared Function FromColorIndex(index As Short) As Color
            Return New Color(index, 0, False)
        End Function

        Friend Shared Function FromIndex(index As Short) As Color
            Return New Color(index, 0, False)
        End Function

        ''' <summary>
        ''' The colorMethod argument is ignored, so this always makes an index colour. AutoCAD
        ''' instead uses the given method as the colour's ColorMethod.
        ''' </summary>
        Public Shared Function FromColorIndex(colorMethod As ColorMethod, colorIndex As Short) As Color
            Return New Color(colorIndex, 0, False)
        End Function

        Public Shared Function FromRgb(r As Byte, g As Byte, b As Byte) As Color
            Return New Color(256, (CInt(r) << 16) Or (CInt(g) << 8) Or b, True)
        End Function

        ' True colours have no method name of their own here; they are told apart by IsTrueColor.
        Public ReadOnly Property ColorMethod As ColorMethod
            Get
                ' A true colour reports the enum value 1 here, which no member of this stub's
                ' ColorMethod names. AutoCAD reports ColorMethod.ByColor for a true colour.
                Return If(_true, CType(1, ColorMethod), ColorMethod.ByAci)
            End Get
        End Property

        Friend ReadOnly Property IsTrueColor As Boolean
            Get
                Return _true
            End Get
        End Property

        Public ReadOnly Property ColorIndex As Short
            Get
                Return _index
            End Get
        End Property

        Friend ReadOnly Property Red As Byte
            Get
                Return CByte((_rgb >> 16) And 255)
            End Get
        End Property

        Friend ReadOnly Property Green As Byte
            Get
                Return CByte((_rgb >> 8) And 255)
            End Get
        End Property

        Friend ReadOnly Property Blue As Byte
            Get
                Return CByte(_rgb And 255)
            End Get
        End Property

        Public ReadOnly Property ColorName As String
            Get
                If _true Then Return Red & "," & Green & "," & Blue
                If _index = 256 Then Return "BYLAYER"
                If _index >= 0 AndAlso _index < Names.Length Then Return Names(_index)
                Return _index.ToString()
            End Get
        End Property

        Public ReadOnly Property IsByLayer As Boolean
            Get
                Return Not _true AndAlso _index = 256
            End Get
        End Property

        ' The RGB colour: a true colour as it is, an index by the standard palette (by block, by layer: white).
        Public ReadOnly Property ColorValue As System.Drawing.Color
            Get
                If _true Then Return System.Drawing.Color.FromArgb(Red, Green, Blue)
                Dim i As Integer = _index
                If i >= 1 AndAlso i <= 9 Then Return System.Drawing.Color.FromArgb(&HFF000000 Or {&HFF0000, &HFFFF00, &HFF00, &HFFFF, &HFF, &HFF00FF, &HFFFFFF, &H808080, &HC0C0C0}(i - 1))
                If i >= 250 AndAlso i <= 255 Then
                    Dim g As Integer = {51, 80, 105, 130, 190, 255}(i - 250)
                    Return System.Drawing.Color.FromArgb(g, g, g)
                End If
                If i < 10 OrElse i > 249 Then Return System.Drawing.Color.White
                ' Rows of ten share a hue 15 degrees apart; even indices are full colour, odd ones half saturated, darker in pairs.
                Dim h As Double = (i \ 10 - 1) * 15.0 / 60, v As Double = {1.0, 0.65, 0.5, 0.3, 0.15}((i Mod 10) \ 2), s As Double = If(i Mod 2 = 0, 1.0, 0.5)
                Dim f As Func(Of Integer, Integer) = Function(n) CInt(255 * (v - v * s * Math.Max(0, Math.Min(1, Math.Min((n + h) Mod 6, 4 - (n + h) Mod 6)))))
                Return System.Drawing.Color.FromArgb(f(5), f(3), f(1))
            End Get
        End Property

        ' A text form that Parse reads back: an index, or r,g,b.
        Friend Function ToText() As String
            Return If(_true, Red & "," & Green & "," & Blue, _index.ToString())
        End Function

        Friend Shared Function Parse(text As String) As Color
            Dim p As String() = text.Split(","c)
            If p.Length = 3 Then Return FromRgb(CByte(p(0)), CByte(p(1)), CByte(p(2)))
            Return FromColorIndex(CShort(text))
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim c As Color = TryCast(obj, Color)
            Return c IsNot Nothing AndAlso c._index = _index AndAlso c._rgb = _rgb AndAlso c._true = _true
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _index Xor _rgb
        End Function

        Public Overrides Function ToString() As String
            Return ColorName
        End Function
    End Class

End Namespace
