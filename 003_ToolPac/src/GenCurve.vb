''' <summary>
''' Solves one circular curve segment. From a bulge and a chord ("BC") it gives the arc's
''' segment area; from two end points and a bulge it also places the point
''' of intersection of the two tangents (IntPnt). CrvSol is False when the values give no curve
''' (zero bulge or zero chord).
''' </summary>
Public Class GenCurve
    Implements IDisposable

    Public CrvSol As Boolean            ' a curve was solved
    Public SegAre As Double             ' area between the arc and its chord
    Public IntPnt As PointX             ' point of intersection of the tangents
    Private Radius As Double
    Private Delta As Double             ' central angle, radians, always positive

    Public Sub New(ByVal SolTyp As String, ByVal ValOne As Double, ByVal ValTwo As Double)
        If UCase(SolTyp) = "BC" Then Solve(ValOne, ValTwo)
    End Sub

    Public Sub New(ByVal BegPnt As PointX, ByVal EndPnt As PointX, ByVal Bulge As Double)
        Dim ChdX As Double = EndPnt.X - BegPnt.X, ChdY As Double = EndPnt.Y - BegPnt.Y
        Solve(Bulge, Math.Sqrt(ChdX * ChdX + ChdY * ChdY))
        If Not CrvSol Then Return
        ' A positive bulge turns counterclockwise, so the tangent at the start points half the
        ' central angle clockwise from the chord, and the tangents meet a tangent length away.
        Dim TanAng As Double = Math.Atan2(ChdY, ChdX) - Math.Sign(Bulge) * Delta / 2
        Dim TanLen As Double = Radius * Math.Tan(Delta / 2)
        IntPnt = New PointX(BegPnt.X + TanLen * Math.Cos(TanAng), BegPnt.Y + TanLen * Math.Sin(TanAng), (BegPnt.Z + EndPnt.Z) / 2)
    End Sub

    Private Sub Solve(ByVal Bulge As Double, ByVal Chord As Double)
        If Bulge = 0 OrElse Chord <= 0 Then Return
        Delta = 4 * Math.Atan(Math.Abs(Bulge))
        Radius = Chord / (2 * Math.Sin(Delta / 2))
        SegAre = Radius * Radius / 2 * (Delta - Math.Sin(Delta))
        CrvSol = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
