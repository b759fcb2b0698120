''' <summary>
''' Plan geometry on the legacy PointX. Azimuths are degrees clockwise from north, like ExtMath;
''' a bulge is tan(included angle / 4), positive for a counterclockwise arc.
''' </summary>
Public Module GenMath

    Private Const TolVal As Double = 0.000000001

    ''' <summary>An angle in degrees brought into [0, 360), e.g. 370 gives 10 and -90 gives 270.</summary>
    Public Function AzimuthNormal(ByVal DegVal As Double) As Double
        Dim NrmVal As Double = DegVal Mod 360.0
        If NrmVal < 0 Then NrmVal += 360.0
        Return If(NrmVal >= 360.0, 0.0, NrmVal)
    End Function

    ''' <summary>A math angle in radians (counterclockwise from +X) as an azimuth in degrees.</summary>
    Public Function Math2Azimuth(ByVal RadVal As Double) As Double
        Return AzimuthNormal(90.0 - GenDouble.ToDegrees(RadVal))
    End Function

    Public Function Rad2Deg(ByVal RadVal As Double) As Double
        Return GenDouble.ToDegrees(RadVal)
    End Function

    Public Function Maximum(ByVal DblLst As List(Of Double)) As Double
        Return DblLst.Max
    End Function

    Public Function Minimum(ByVal DblLst As List(Of Double)) As Double
        Return DblLst.Min
    End Function

    Public Function AzimuthX(ByVal Pnt1 As PointX, ByVal Pnt2 As PointX) As Double
        Return ExtMath.Azimuth(XYZ2P3D(Pnt1), XYZ2P3D(Pnt2))
    End Function

    Public Function DistanceX(ByVal Pnt1 As PointX, ByVal Pnt2 As PointX, ByVal Use3D As Boolean) As Double
        Return ExtMath.Distance(XYZ2P3D(Pnt1), XYZ2P3D(Pnt2), Use3D)
    End Function

    ''' <summary>The point DstVal away along azimuth AzmVal; ElvVal is its Z, Double.MinValue keeps the Z of BasPnt.</summary>
    Public Function PntPolarX(ByVal BasPnt As PointX, ByVal AzmVal As Double, ByVal DstVal As Double, ByVal ElvVal As Double) As PointX
        Return P3D2XYZ(ExtMath.PntPolar(XYZ2P3D(BasPnt), AzmVal, DstVal, ElvVal))
    End Function

    ''' <summary>True when the points are no farther apart than TolDst (in plan unless Use3D).</summary>
    Public Function PntEqualX(ByVal Pnt1 As PointX, ByVal Pnt2 As PointX, ByVal Use3D As Boolean, ByVal TolDst As Double) As Boolean
        Return DistanceX(Pnt1, Pnt2, Use3D) <= TolDst
    End Function

    ''' <summary>False for a point with a NaN or infinite coordinate, as PmtGetPoint gives for Enter.</summary>
    Public Function PntIsValidX(ByVal Pnt As PointX) As Boolean
        Return Not {Pnt.X, Pnt.Y, Pnt.Z}.Any(Function(CrdVal) Double.IsNaN(CrdVal) OrElse Double.IsInfinity(CrdVal))
    End Function

    ''' <summary>True when the ring of points runs clockwise (negative shoelace area).</summary>
    Public Function ClockwiseX(ByVal PntLst As List(Of PointX)) As Boolean
        Return SupExtPoint3d.Clockwise(XYZ2P3D(PntLst))
    End Function

    ''' <summary>The point of PntLst nearest Pnt in plan; an empty list gives Pnt itself.</summary>
    Public Function PntClosestX(ByVal Pnt As PointX, ByVal PntLst As List(Of PointX)) As PointX
        If PntLst.Count = 0 Then Return Pnt
        Return PntLst.OrderBy(Function(LstPnt) DistanceX(Pnt, LstPnt, False)).First
    End Function

    ''' <summary>
    ''' The index of the point of PntArr nearest Pnt (in plan unless Use3D), searched from BegIdx
    ''' to EndIdx (-1 for the first or last). ExcOnly True accepts only a point within 1e-8 and
    ''' gives -1 otherwise; the first of equally near points wins.
    ''' </summary>
    Public Function PntArrIndexX(ByVal Pnt As PointX, ByVal PntArr() As PointX, ByVal Use3D As Boolean, ByVal ExcOnly As Boolean, ByVal BegIdx As Integer, ByVal EndIdx As Integer) As Integer
        If BegIdx < 0 Then BegIdx = 0
        If EndIdx < 0 OrElse EndIdx > PntArr.Length - 1 Then EndIdx = PntArr.Length - 1
        Dim RetIdx As Integer = -1, MinDst As Double = Double.MaxValue
        For PntIdx As Integer = BegIdx To EndIdx
            Dim PntDst As Double = DistanceX(Pnt, PntArr(PntIdx), Use3D)
            If PntDst < MinDst Then MinDst = PntDst : RetIdx = PntIdx
        Next
        If ExcOnly AndAlso MinDst > 0.00000001 Then Return -1
        Return RetIdx
    End Function

    ''' <summary>
    ''' Sets the Z of the points between BegIdx and EndIdx on a straight grade between their two
    ''' elevations, in proportion to the plan distance along the points.
    ''' </summary>
    Public Sub GradeApplyX(ByVal PntArr() As PointX, ByVal BegIdx As Integer, ByVal EndIdx As Integer)
        If BegIdx > EndIdx Then GenSystem.SwapWith(BegIdx, EndIdx)
        Dim TotLen As Double = 0
        For PntIdx As Integer = BegIdx To EndIdx - 1
            TotLen += DistanceX(PntArr(PntIdx), PntArr(PntIdx + 1), False)
        Next
        If TotLen = 0 Then Exit Sub
        Dim BegElv As Double = PntArr(BegIdx).Z, DltElv As Double = PntArr(EndIdx).Z - BegElv
        Dim CurLen As Double = 0
        For PntIdx As Integer = BegIdx + 1 To EndIdx - 1
            CurLen += DistanceX(PntArr(PntIdx - 1), PntArr(PntIdx), False)
            PntArr(PntIdx).Z = BegElv + DltElv * CurLen / TotLen
        Next
    End Sub

    ''' <summary>
    ''' Plan intersections of segment A (A1 to A2, bulge BulA) with segment B (B1 to B2, bulge
    ''' BulB); a zero bulge is a straight line. Every crossing of the endless lines or full
    ''' circles is graded 1 when it lies on both segments, 2 on A only, 3 on B only and 4 on
    ''' neither; only the grades in ValInt are returned (Nothing means {1}). The Z of a point is
    ''' interpolated along B, the object crossed.
    ''' </summary>
    Public Function ObjIsectTwoX(ByVal A1 As PointX, ByVal A2 As PointX, ByVal BulA As Double, ByVal B1 As PointX, ByVal B2 As PointX, ByVal BulB As Double, ByVal ValInt As List(Of Integer)) As List(Of PointX)
        Dim OutLst As New List(Of PointX)
        If ValInt Is Nothing Then ValInt = New List(Of Integer)({1})
        Dim CtrA, CtrB As PointX, RadA, RadB As Double
        Dim ArcA As Boolean = SegArc(A1, A2, BulA, CtrA, RadA), ArcB As Boolean = SegArc(B1, B2, BulB, CtrB, RadB)
        Dim CndLst As New List(Of PointX)
        If Not ArcA AndAlso Not ArcB Then
            Dim IntPnt As Autodesk.AutoCAD.Geometry.Point3d
            If ExtMath.PntIntDirDir(XYZ2P3D(A1), XYZ2P3D(A2), XYZ2P3D(B1), XYZ2P3D(B2), IntPnt) > 0 Then CndLst.Add(P3D2XYZ(IntPnt))
        ElseIf ArcA AndAlso ArcB Then
            CndLst = IsectCirCir(CtrA, RadA, CtrB, RadB)
        ElseIf ArcA Then
            CndLst = IsectLinCir(B1, B2, CtrA, RadA)
        Else
            CndLst = IsectLinCir(A1, A2, CtrB, RadB)
        End If
        For Each CndPnt As PointX In CndLst
            Dim ParA As Double = SegParam(A1, A2, BulA, CtrA, CndPnt), ParB As Double = SegParam(B1, B2, BulB, CtrB, CndPnt)
            Dim OnA As Boolean = ParA >= -TolVal AndAlso ParA <= 1 + TolVal, OnB As Boolean = ParB >= -TolVal AndAlso ParB <= 1 + TolVal
            Dim GrdInt As Integer = If(OnA, If(OnB, 1, 2), If(OnB, 3, 4))
            If ValInt.Contains(GrdInt) Then
                CndPnt.Z = B1.Z + (B2.Z - B1.Z) * ParB
                OutLst.Add(CndPnt)
            End If
        Next
        Return OutLst
    End Function

    ' For a bulged segment gives its center and radius and returns True; a straight one returns False.
    Private Function SegArc(ByVal Pnt1 As PointX, ByVal Pnt2 As PointX, ByVal BulVal As Double, ByRef CtrPnt As PointX, ByRef RadVal As Double) As Boolean
        Dim ChdLen As Double = DistanceX(Pnt1, Pnt2, False)
        If BulVal = 0 OrElse ChdLen = 0 Then Return False
        ' Half chord s and sagitta h = b*s give the signed radius r = (s^2 + h^2) / 2h; the center
        ' lies r - h to the left of the chord (to the right for a negative bulge).
        Dim HlfChd As Double = ChdLen / 2, SagVal As Double = BulVal * HlfChd
        Dim SgnRad As Double = (HlfChd ^ 2 + SagVal ^ 2) / (2 * SagVal)
        Dim OfsVal As Double = (SgnRad - SagVal) / ChdLen
        CtrPnt = New PointX((Pnt1.X + Pnt2.X) / 2 - (Pnt2.Y - Pnt1.Y) * OfsVal, (Pnt1.Y + Pnt2.Y) / 2 + (Pnt2.X - Pnt1.X) * OfsVal, Pnt1.Z)
        RadVal = Math.Abs(SgnRad)
        Return True
    End Function

    ' Where Pnt lies along a segment: 0 at Pnt1, 1 at Pnt2 (fraction of the line, or of the arc's
    ' sweep measured from the arc's middle so points off either end fall below 0 or above 1).
    Private Function SegParam(ByVal Pnt1 As PointX, ByVal Pnt2 As PointX, ByVal BulVal As Double, ByVal CtrPnt As PointX, ByVal Pnt As PointX) As Double
        If BulVal = 0 OrElse DistanceX(Pnt1, Pnt2, False) = 0 Then
            Dim DltX As Double = Pnt2.X - Pnt1.X, DltY As Double = Pnt2.Y - Pnt1.Y
            If DltX = 0 AndAlso DltY = 0 Then Return 0
            Return ((Pnt.X - Pnt1.X) * DltX + (Pnt.Y - Pnt1.Y) * DltY) / (DltX ^ 2 + DltY ^ 2)
        End If
        Dim TotAng As Double = 4 * Math.Atan(Math.Abs(BulVal))
        Dim SwpAng As Double = Math.Atan2(Pnt.Y - CtrPnt.Y, Pnt.X - CtrPnt.X) - Math.Atan2(Pnt1.Y - CtrPnt.Y, Pnt1.X - CtrPnt.X)
        If BulVal < 0 Then SwpAng = -SwpAng
        ' Bring the sweep into (middle - pi, middle + pi].
        Dim MidAng As Double = TotAng / 2
        SwpAng = MidAng + Math.IEEERemainder(SwpAng - MidAng, 2 * Math.PI)
        Return SwpAng / TotAng
    End Function

    ' Crossings of the endless line Pnt1-Pnt2 with a circle (one point when tangent).
    Private Function IsectLinCir(ByVal Pnt1 As PointX, ByVal Pnt2 As PointX, ByVal CtrPnt As PointX, ByVal RadVal As Double) As List(Of PointX)
        Dim OutLst As New List(Of PointX)
        Dim LinLen As Double = DistanceX(Pnt1, Pnt2, False)
        If LinLen = 0 Then Return OutLst
        Dim UntX As Double = (Pnt2.X - Pnt1.X) / LinLen, UntY As Double = (Pnt2.Y - Pnt1.Y) / LinLen
        ' Foot of the perpendicular from the center, then half the chord either side of it.
        Dim FotPar As Double = (CtrPnt.X - Pnt1.X) * UntX + (CtrPnt.Y - Pnt1.Y) * UntY
        Dim FotX As Double = Pnt1.X + FotPar * UntX, FotY As Double = Pnt1.Y + FotPar * UntY
        Dim HlfSqr As Double = RadVal ^ 2 - ((FotX - CtrPnt.X) ^ 2 + (FotY - CtrPnt.Y) ^ 2)
        If HlfSqr < -TolVal * RadVal ^ 2 Then Return OutLst
        Dim HlfChd As Double = Math.Sqrt(Math.Max(0, HlfSqr))
        OutLst.Add(New PointX(FotX - HlfChd * UntX, FotY - HlfChd * UntY, 0))
        If HlfChd > 0 Then OutLst.Add(New PointX(FotX + HlfChd * UntX, FotY + HlfChd * UntY, 0))
        Return OutLst
    End Function

    ' Crossings of two circles (one point when they touch, none when concentric).
    Private Function IsectCirCir(ByVal Ctr1 As PointX, ByVal Rad1 As Double, ByVal Ctr2 As PointX, ByVal Rad2 As Double) As List(Of PointX)
        Dim OutLst As New List(Of PointX)
        Dim CtrDst As Double = DistanceX(Ctr1, Ctr2, False)
        If CtrDst = 0 Then Return OutLst
        Dim AlnDst As Double = (CtrDst ^ 2 + Rad1 ^ 2 - Rad2 ^ 2) / (2 * CtrDst)
        Dim HlfSqr As Double = Rad1 ^ 2 - AlnDst ^ 2
        If HlfSqr < -TolVal * Rad1 ^ 2 Then Return OutLst
        Dim HlfChd As Double = Math.Sqrt(Math.Max(0, HlfSqr))
        Dim UntX As Double = (Ctr2.X - Ctr1.X) / CtrDst, UntY As Double = (Ctr2.Y - Ctr1.Y) / CtrDst
        Dim BasX As Double = Ctr1.X + AlnDst * UntX, BasY As Double = Ctr1.Y + AlnDst * UntY
        OutLst.Add(New PointX(BasX - HlfChd * UntY, BasY + HlfChd * UntX, 0))
        If HlfChd > 0 Then OutLst.Add(New PointX(BasX + HlfChd * UntY, BasY - HlfChd * UntX, 0))
        Return OutLst
    End Function

End Module
