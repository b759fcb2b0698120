Imports System.Runtime.CompilerServices

''' <summary>Double helpers. Angles: degrees and radians as named.</summary>
Public Module GenDouble

    <Extension()> Public Function Add(ByVal Val1 As Double, ByVal Val2 As Double) As Double
        Return Val1 + Val2
    End Function

    <Extension()> Public Function MultiplyBy(ByVal Val1 As Double, ByVal Val2 As Double) As Double
        Return Val1 * Val2
    End Function

    ''' <summary>Val1 / Val2, or 0 when Val2 is 0.</summary>
    <Extension()> Public Function DivideBy(ByVal Val1 As Double, ByVal Val2 As Double) As Double
        Return If(Val2 = 0, 0, Val1 / Val2)
    End Function

    ''' <summary>True when the two values differ by no more than TolVal.</summary>
    <Extension()> Public Function FuzzEqual(ByVal Val1 As Double, ByVal Val2 As Double, ByVal TolVal As Double) As Boolean
        Return Math.Abs(Val1 - Val2) <= TolVal
    End Function

    ''' <summary>The value with its sign flipped, e.g. the bulge of a segment walked backwards.</summary>
    Public Function Inverted(ByVal Val As Double) As Double
        Return -Val
    End Function

    ''' <summary>
    ''' Val rounded to a multiple of UntVal: up for a positive unit, down for a negative one,
    ''' e.g. (7, 5) gives 10 and (7, -5) gives 5. A zero unit leaves Val. The ratio is rounded
    ''' to 9 decimals first so a value already on the grid stays there.
    ''' </summary>
    Public Function RoundBy(ByVal Val As Double, ByVal UntVal As Double) As Double
        If UntVal = 0 Then Return Val
        Return Math.Ceiling(Math.Round(Val / UntVal, 9)) * UntVal
    End Function

    <Extension()> Public Function RoundTo(ByVal Val As Double, ByVal DecCnt As Integer) As Double
        Return Math.Round(Val, DecCnt)
    End Function

    Public Function ToDegrees(ByVal RadVal As Double) As Double
        Return RadVal * 180.0 / Math.PI
    End Function

    Public Function ToRadians(ByVal DegVal As Double) As Double
        Return DegVal * Math.PI / 180.0
    End Function

    Public Function ToSingle(ByVal Val As Double) As Single
        Return CSng(Val)
    End Function

    ''' <summary>The whole part of a number given as text (0 when not numeric), e.g. "12.7" gives 12.</summary>
    <Extension()> Public Function ToInteger(ByVal Str As String) As Integer
        Return ToInteger(GenStrings.ToDouble(Str))
    End Function

    ''' <summary>The whole part of Val, e.g. a curve parameter 2.7 gives segment 2.</summary>
    Public Function ToInteger(ByVal Val As Double) As Integer
        Return CInt(Math.Truncate(Val))
    End Function

End Module
