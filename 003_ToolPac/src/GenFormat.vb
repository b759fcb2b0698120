Imports System.Globalization

''' <summary>Number and angle text. Angles are in degrees; directions are azimuths (clockwise from north).</summary>
Public Module GenFormat

    ''' <summary>
    ''' Degrees as degrees, minutes and seconds with SecDec decimals on the seconds, e.g.
    ''' (45.5042, 0) gives 45°30'15". Rounding carries into minutes and degrees.
    ''' </summary>
    Public Function FmtDmsAng(ByVal DegVal As Double, ByVal SecDec As Integer) As String
        Dim SgnStr As String = If(DegVal < 0, "-", "")
        Dim TotSec As Double = Math.Round(Math.Abs(DegVal) * 3600.0, SecDec)
        Dim DegInt As Integer = CInt(Math.Floor(TotSec / 3600.0))
        Dim MinInt As Integer = CInt(Math.Floor((TotSec - DegInt * 3600.0) / 60.0))
        Dim SecVal As Double = Math.Round(TotSec - DegInt * 3600.0 - MinInt * 60.0, SecDec)
        Return SgnStr & DegInt & "°" & MinInt.ToString("00") & "'" & SecVal.ToString("00" & If(SecDec > 0, "." & New String("0"c, SecDec), ""), CultureInfo.InvariantCulture) & """"
    End Function

    ''' <summary>
    ''' An azimuth as a quadrant bearing, e.g. 135.5 gives S44°30'00"E. SecDec is the decimals
    ''' on the seconds, SpcCnt the spaces between the quadrant letters and the angle (1 gives
    ''' "S 44°30'00" E").
    ''' </summary>
    Public Function FmtBearing(ByVal AzmVal As Double, ByVal SecDec As Integer, ByVal SpcCnt As Integer) As String
        Dim AzmNrm As Double = GenMath.AzimuthNormal(AzmVal)
        Dim NorSou As String = If(AzmNrm <= 90 OrElse AzmNrm > 270, "N", "S")
        Dim EasWes As String = If(AzmNrm < 180, "E", "W")
        Dim BrgAng As Double
        Select Case AzmNrm
            Case Is <= 90 : BrgAng = AzmNrm
            Case Is <= 180 : BrgAng = 180 - AzmNrm
            Case Is <= 270 : BrgAng = AzmNrm - 180
            Case Else : BrgAng = 360 - AzmNrm
        End Select
        Dim SpcStr As New String(" "c, Math.Max(0, SpcCnt))
        Return NorSou & SpcStr & FmtDmsAng(BrgAng, SecDec) & SpcStr & EasWes
    End Function

    ''' <summary>Val with at most SigCnt significant digits, invariant culture, e.g. (0.1, 16) gives "0.1".</summary>
    Public Function FormatSig(ByVal Val As Double, ByVal SigCnt As Integer) As String
        Return Val.ToString("G" & SigCnt, CultureInfo.InvariantCulture)
    End Function

End Module
