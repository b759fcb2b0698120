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

        Friend Shared Function FromRgb(r As Byte, g As Byte, b As Byte) As Color
            Return New Color(256, (CInt(r) << 16) Or (CInt(g) << 8) Or b, True)
        End Function

        ' True colours have no method name of their own here; they are told apart by IsTrueColor.
        Public ReadOnly Property ColorMethod As ColorMethod
            Get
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
