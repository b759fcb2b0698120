''' <summary>
''' Strokes text with a small built-in single-line vector font. Each glyph lies on a grid 4 units
''' wide and 6 high (the cap height) and advances 6 units, so one unit is Height / 6. Lower case
''' uses the capitals; characters without a glyph leave a gap. The strokes are aligned by Align
''' (an attachment point, 1 top left to 9 bottom right; anything else is baseline left), rotated
''' by Rotation degrees about Location and moved there.
''' </summary>
Public Class GenVectFont
    Implements IDisposable

    Public Align As Integer
    Public Height As Double = 1
    Public Location As PointX
    Public Rotation As Double

    Private ReadOnly StrCol As New List(Of List(Of PointX))

    ' Each stroke is a run of grid points written as two digits "xy"; strokes are split by "|".
    Private Shared ReadOnly Glyphs As New Dictionary(Of Char, String) From {
        {"A"c, "0004264440|0343"}, {"B"c, "00063645443303|3342413000"}, {"C"c, "4536160501103041"},
        {"D"c, "00063645413000"}, {"E"c, "46060040|0333"}, {"F"c, "460600|0333"},
        {"G"c, "45361605011030414323"}, {"H"c, "0006|4640|0343"}, {"I"c, "1636|2620|1030"},
        {"J"c, "4641301001"}, {"K"c, "0006|4602|1340"}, {"L"c, "060040"}, {"M"c, "0006244640"},
        {"N"c, "00064046"}, {"O"c, "160501103041453616"}, {"P"c, "00063645443303"},
        {"Q"c, "160501103041453616|2240"}, {"R"c, "00063645443303|2340"}, {"S"c, "453616050413334241301001"},
        {"T"c, "0646|2620"}, {"U"c, "060110304146"}, {"V"c, "062046"}, {"W"c, "0610223046"},
        {"X"c, "0046|0640"}, {"Y"c, "062346|2320"}, {"Z"c, "06460040"}, {"0"c, "160501103041453616|0145"},
        {"1"c, "152620|1030"}, {"2"c, "05163645440040"}, {"3"c, "0516364544334241301001|1333"},
        {"4"c, "30360242"}, {"5"c, "4606033342413000"}, {"6"c, "4536160501103041423303"}, {"7"c, "064610"},
        {"8"c, "13040516364544331302011030414233"}, {"9"c, "4313040516364541301001"}, {"."c, "2021"},
        {","c, "2110"}, {"-"c, "1333"}, {"+"c, "1333|2224"}, {"/"c, "0046"}, {":"c, "2122|2425"},
        {"("c, "36252130"}, {")"c, "16252110"}, {"="c, "1232|1434"}, {"'"c, "2625"}, {"_"c, "0040"}}

    ''' <summary>
    ''' Replaces the stored strokes with those of TxtStr, placed by the current settings.
    ''' </summary>
    Public Sub BuildSimple(ByVal TxtStr As String)
        StrCol.Clear()
        TxtStr = If(TxtStr, "")
        Dim TxtWid As Double = Math.Max(TxtStr.Length * 6 - 2, 0)
        Dim OffX As Double = 0, OffY As Double = 0
        If Align >= 1 AndAlso Align <= 9 Then
            OffX = -((Align - 1) Mod 3) * TxtWid / 2
            OffY = -(2 - (Align - 1) \ 3) * 3
        End If
        Dim Scl As Double = Height / 6
        Dim CosRot As Double = Math.Cos(Rotation * Math.PI / 180), SinRot As Double = Math.Sin(Rotation * Math.PI / 180)
        For ChrIdx As Integer = 0 To TxtStr.Length - 1
            Dim GlyStr As String = Nothing
            If Not Glyphs.TryGetValue(Char.ToUpperInvariant(TxtStr(ChrIdx)), GlyStr) Then Continue For
            For Each StkStr As String In GlyStr.Split("|"c)
                Dim StkPts As New List(Of PointX)
                For PntIdx As Integer = 0 To StkStr.Length - 2 Step 2
                    Dim GrdX As Double = (ChrIdx * 6 + Val(StkStr(PntIdx)) + OffX) * Scl
                    Dim GrdY As Double = (Val(StkStr(PntIdx + 1)) + OffY) * Scl
                    StkPts.Add(New PointX(Location.X + GrdX * CosRot - GrdY * SinRot, Location.Y + GrdX * SinRot + GrdY * CosRot, Location.Z))
                Next
                StrCol.Add(StkPts)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The built strokes. All gives every stroke; Outer and Inner give only the closed strokes
    ''' that run counterclockwise or clockwise.
    ''' </summary>
    Friend Function Results(ByVal Scope As GenShared.RegionScope) As List(Of List(Of PointX))
        If Scope = GenShared.RegionScope.All Then Return StrCol
        Dim OutCol As New List(Of List(Of PointX))
        For Each StkPts As List(Of PointX) In StrCol
            If Not StkPts.First.Equals(StkPts.Last) Then Continue For
            Dim StkAre As Double = 0
            For Idx As Integer = 0 To StkPts.Count - 2
                StkAre += StkPts(Idx).X * StkPts(Idx + 1).Y - StkPts(Idx + 1).X * StkPts(Idx).Y
            Next
            If Math.Sign(StkAre) = Scope Then OutCol.Add(StkPts)
        Next
        Return OutCol
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        StrCol.Clear()
    End Sub
End Class
