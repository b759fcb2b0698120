Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Plan geometry on Point3d. An azimuth is in degrees clockwise from north (+Y); a math angle
''' is in radians counterclockwise from +X. Use3D True measures with Z as well.
''' </summary>
Public Module ExtMath

    ''' <summary>The azimuth from Pnt1 to Pnt2 in [0, 360); 0 for coincident points.</summary>
    Public Function Azimuth(ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d) As Double
        Return GenMath.AzimuthNormal(GenDouble.ToDegrees(Math.Atan2(Pnt2.X - Pnt1.X, Pnt2.Y - Pnt1.Y)))
    End Function

    ''' <summary>The math angle from Pnt1 to Pnt2 in [0, 2pi), as used for text rotation.</summary>
    Public Function AngleMath(ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d) As Double
        Dim AngVal As Double = Math.Atan2(Pnt2.Y - Pnt1.Y, Pnt2.X - Pnt1.X)
        Return If(AngVal < 0, AngVal + 2 * Math.PI, AngVal)
    End Function

    ''' <summary>
    ''' The angle at CtrPnt in degrees [0, 360) turning from the direction of Pnt1 to that of
    ''' Pnt2: clockwise when UseClk is True, counterclockwise otherwise. The two results add up to
    ''' 360 (or are both 0).
    ''' </summary>
    Public Function Angle3P(ByVal CtrPnt As Point3d, ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal UseClk As Boolean) As Double
        Dim AngVal As Double = Azimuth(CtrPnt, Pnt2) - Azimuth(CtrPnt, Pnt1)
        Return GenMath.AzimuthNormal(If(UseClk, AngVal, -AngVal))
    End Function

    Public Function Distance(ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal Use3D As Boolean) As Double
        Dim DisZ As Double = If(Use3D, Pnt2.Z - Pnt1.Z, 0)
        Return Math.Sqrt((Pnt2.X - Pnt1.X) ^ 2 + (Pnt2.Y - Pnt1.Y) ^ 2 + DisZ ^ 2)
    End Function

    ''' <summary>
    ''' The point DstVal away from BasPnt along azimuth AzmVal. ElvVal is its Z, or
    ''' Double.MinValue to keep the Z of BasPnt.
    ''' </summary>
    Public Function PntPolar(ByVal BasPnt As Point3d, ByVal AzmVal As Double, ByVal DstVal As Double, ByVal ElvVal As Double) As Point3d
        Dim AngRad As Double = GenDouble.ToRadians(AzmVal)
        Return New Point3d(BasPnt.X + DstVal * Math.Sin(AngRad), BasPnt.Y + DstVal * Math.Cos(AngRad), If(ElvVal = Double.MinValue, BasPnt.Z, ElvVal))
    End Function

    ''' <summary>
    ''' Intersects the endless plan lines Pnt1-Pnt2 and Pnt3-Pnt4. Returns 1 and sets IntPnt (Z of
    ''' Pnt1) when they cross, 0 when they are parallel or a line has no length.
    ''' </summary>
    Public Function PntIntDirDir(ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal Pnt3 As Point3d, ByVal Pnt4 As Point3d, ByRef IntPnt As Point3d) As Integer
        Dim Dx1 As Double = Pnt2.X - Pnt1.X, Dy1 As Double = Pnt2.Y - Pnt1.Y
        Dim Dx2 As Double = Pnt4.X - Pnt3.X, Dy2 As Double = Pnt4.Y - Pnt3.Y
        Dim DetVal As Double = Dx1 * Dy2 - Dy1 * Dx2
        If Math.Abs(DetVal) <= 0.000000000001 * Math.Max(1.0, Math.Sqrt((Dx1 ^ 2 + Dy1 ^ 2) * (Dx2 ^ 2 + Dy2 ^ 2))) Then Return 0
        Dim ParVal As Double = ((Pnt3.X - Pnt1.X) * Dy2 - (Pnt3.Y - Pnt1.Y) * Dx2) / DetVal
        IntPnt = New Point3d(Pnt1.X + ParVal * Dx1, Pnt1.Y + ParVal * Dy1, Pnt1.Z)
        Return 1
    End Function

End Module
