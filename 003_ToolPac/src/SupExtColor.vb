Imports Autodesk.AutoCAD.Colors

Public Module SupExtColor

    Private ReadOnly ColorNames As String() = {"BYBLOCK", "RED", "YELLOW", "GREEN", "CYAN", "BLUE", "MAGENTA", "WHITE"}

    ''' <summary>A colour index from a name (BYBLOCK 0, RED 1 ... WHITE 7) or a number 0 to 256; BYLAYER and anything else give 256.</summary>
    Public Function String2Index(ByVal ColStr As String) As Integer
        Dim ColNam As String = If(ColStr, "").Trim.ToUpper
        Dim ColIdx As Integer = Array.IndexOf(ColorNames, ColNam)
        If ColIdx >= 0 Then Return ColIdx
        If Integer.TryParse(ColNam, ColIdx) AndAlso ColIdx >= 0 AndAlso ColIdx <= 256 Then Return ColIdx
        Return 256
    End Function

    ''' <summary>A true colour from "R,G,B", else an index colour as String2Index reads it.</summary>
    Public Function String2Color(ByVal ColStr As String) As Autodesk.AutoCAD.Colors.Color
        Dim RgbPrt As String() = If(ColStr, "").Split(","c)
        If RgbPrt.Length = 3 Then Return Autodesk.AutoCAD.Colors.Color.FromRgb(CByte(RgbPrt(0).Trim), CByte(RgbPrt(1).Trim), CByte(RgbPrt(2).Trim))
        Return Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, CShort(String2Index(ColStr)))
    End Function

    ''' <summary>The true colour of a system colour (alpha dropped).</summary>
    Public Function System2Color(ByVal SysCol As System.Drawing.Color) As Autodesk.AutoCAD.Colors.Color
        Return Autodesk.AutoCAD.Colors.Color.FromRgb(SysCol.R, SysCol.G, SysCol.B)
    End Function

End Module
