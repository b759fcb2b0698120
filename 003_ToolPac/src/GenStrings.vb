Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' String helpers. A "valid" string is one that is not Nothing, empty or only blanks.
''' </summary>
Public Module GenStrings

    ''' <summary>Text case conversions; the values are the keyword order Upper, Lower, Sentence, Title.</summary>
    Public Enum CaseMethod
        Upper
        Lower
        Sentence
        Title
    End Enum

    Public Function IsValid(ByVal Str As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(Str)
    End Function

    Public Function IsInvalid(ByVal Str As String) As Boolean
        Return String.IsNullOrWhiteSpace(Str)
    End Function

    ''' <summary>Adds Str to StrLst unless the list already holds it (case sensitive).</summary>
    Public Sub CheckAdd(ByVal StrLst As List(Of String), ByVal Str As String)
        If Not StrLst.Contains(Str) Then StrLst.Add(Str)
    End Sub

    ''' <summary>
    ''' The text between the first BegStr and the EndStr after it, markers excluded; "" when either
    ''' is missing. Example: Extract("\fArial|b1;x", "\f", ";") gives "Arial|b1".
    ''' </summary>
    Public Function Extract(ByVal Str As String, ByVal BegStr As String, ByVal EndStr As String) As String
        If Str Is Nothing Then Return ""
        Dim BegIdx As Integer = Str.IndexOf(BegStr, StringComparison.Ordinal)
        If BegIdx < 0 Then Return ""
        BegIdx += BegStr.Length
        Dim EndIdx As Integer = Str.IndexOf(EndStr, BegIdx, StringComparison.Ordinal)
        If EndIdx < 0 Then Return ""
        Return Str.Substring(BegIdx, EndIdx - BegIdx)
    End Function

    ''' <summary>
    ''' Removes every span from BegStr to the next EndStr. WithMrk True removes the markers too,
    ''' False keeps them around an emptied span.
    ''' </summary>
    Public Function Remove(ByVal Str As String, ByVal BegStr As String, ByVal EndStr As String, ByVal WithMrk As Boolean) As String
        If Str Is Nothing Then Return ""
        Dim BegIdx As Integer = Str.IndexOf(BegStr, StringComparison.Ordinal)
        Do While BegIdx >= 0
            Dim EndIdx As Integer = Str.IndexOf(EndStr, BegIdx + BegStr.Length, StringComparison.Ordinal)
            If EndIdx < 0 Then Exit Do
            If WithMrk Then
                Str = Str.Remove(BegIdx, EndIdx + EndStr.Length - BegIdx)
            Else
                BegIdx += BegStr.Length
                Str = Str.Remove(BegIdx, EndIdx - BegIdx)
                BegIdx += EndStr.Length
            End If
            BegIdx = Str.IndexOf(BegStr, BegIdx, StringComparison.Ordinal)
        Loop
        Return Str
    End Function

    ''' <summary>Str between two QotStr, e.g. InQuotes("%lu6", """") gives "%lu6" with the quotes.</summary>
    Public Function InQuotes(ByVal Str As String, ByVal QotStr As String) As String
        Return QotStr & Str & QotStr
    End Function

    ''' <summary>The number in Str (current culture, as IsNumeric reads it), 0 when it is not numeric.</summary>
    Public Function ToDouble(ByVal Str As String) As Double
        If Not IsValid(Str) OrElse Not IsNumeric(Str) Then Return 0
        Return CDbl(Str)
    End Function

    ''' <summary>True for "True" (any case) or a non-zero number, otherwise False.</summary>
    Public Function ToBoolean(ByVal Str As String) As Boolean
        Dim BolVal As Boolean
        If Boolean.TryParse(Trim(Str), BolVal) Then Return BolVal
        Return IsNumeric(Str) AndAlso CDbl(Str) <> 0
    End Function

    ''' <summary>Each item with white space (line breaks included) trimmed; empty items are dropped.</summary>
    Public Function Trimmed(ByVal StrLst As List(Of String)) As List(Of String)
        Return StrLst.Where(Function(Str) Str IsNot Nothing).Select(Function(Str) Str.Trim).Where(Function(Str) Str.Length > 0).ToList
    End Function

    Public Function Joined(ByVal StrLst As List(Of String), ByVal SepStr As String) As String
        Return String.Join(SepStr, StrLst)
    End Function

    ''' <summary>
    ''' The first number inside Str (optional minus, digits, optional decimals), "" when there is
    ''' none. Example: "12.5'" gives "12.5".
    ''' </summary>
    Public Function Numbers(ByVal Str As String) As String
        If Str Is Nothing Then Return ""
        Return Regex.Match(Str, "-?(\d+\.?\d*|\.\d+)").Value
    End Function

    ''' <summary>The last ChrCnt characters of Str, padded on the left with PadStr: ("5", 3, " ") gives "  5".</summary>
    Public Function RightChars(ByVal Str As String, ByVal ChrCnt As Integer, ByVal PadStr As String) As String
        Dim PadChr As Char = If(String.IsNullOrEmpty(PadStr), " "c, PadStr(0))
        Return Right(Str.PadLeft(ChrCnt, PadChr), ChrCnt)
    End Function

    ''' <summary>The CaseMethod value of a keyword (Upper, Lower, Sentence, Title); Upper when unknown.</summary>
    Public Function CaseString(ByVal Str As String) As Integer
        Dim CasVal As CaseMethod
        If Not [Enum].TryParse(Trim(Str), True, CasVal) Then CasVal = CaseMethod.Upper
        Return CasVal
    End Function

    ''' <summary>
    ''' Str in the given case. Sentence capitalizes the first letter of the text and of each
    ''' sentence (after . ! or ?); Title capitalizes the first letter of every word.
    ''' </summary>
    Public Function ToCase(ByVal Str As String, ByVal CasMth As CaseMethod) As String
        If Str Is Nothing Then Return ""
        Select Case CasMth
            Case CaseMethod.Upper : Return Str.ToUpper
            Case CaseMethod.Lower : Return Str.ToLower
            Case CaseMethod.Title : Return Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(Str.ToLower)
            Case Else
                Dim ChrArr() As Char = Str.ToLower.ToCharArray
                Dim CapNxt As Boolean = True
                For ChrIdx As Integer = 0 To ChrArr.Length - 1
                    If CapNxt AndAlso Char.IsLetter(ChrArr(ChrIdx)) Then
                        ChrArr(ChrIdx) = Char.ToUpper(ChrArr(ChrIdx)) : CapNxt = False
                    ElseIf ".!?".IndexOf(ChrArr(ChrIdx)) >= 0 Then
                        CapNxt = True
                    End If
                Next
                Return New String(ChrArr)
        End Select
    End Function

    ''' <summary>A prompt in the house form "DS> text".</summary>
    Public Function SufPmtStr(ByVal PmtStr As String) As String
        Return "DS> " & PmtStr
    End Function

    ''' <summary>
    ''' A Format pattern with DecCnt decimals, e.g. (3, False) gives "0.000"; Grouped adds the
    ''' thousands separator ("#,##0.000").
    ''' </summary>
    Public Function FormatStr(ByVal DecCnt As Integer, ByVal Grouped As Boolean) As String
        Return If(Grouped, "#,##0", "0") & If(DecCnt > 0, "." & New String("0"c, DecCnt), "")
    End Function

    ''' <summary>A color index as the CECOLOR text: 0 is BYBLOCK, 256 BYLAYER, others the number.</summary>
    Public Function Value2String(ByVal ColIdx As Integer) As String
        Select Case ColIdx
            Case 0 : Return "BYBLOCK"
            Case 256 : Return "BYLAYER"
            Case Else : Return ColIdx.ToString
        End Select
    End Function

    ''' <summary>True for a file path that is neither rooted nor a URL (no "://").</summary>
    Public Function IsRelativeName(ByVal FilNam As String) As Boolean
        If Not IsValid(FilNam) OrElse FilNam.Contains("://") Then Return False
        Return Not (Path.IsPathRooted(FilNam) OrElse FilNam Like "[A-Za-z]:*" OrElse FilNam.StartsWith("\"))
    End Function

    ''' <summary>
    ''' RelNam resolved against the folder of BasNam (a full file name), e.g. ("C:\Job\a.dwg",
    ''' "..\Doc\b.pdf") gives "C:\Doc\b.pdf". Backslashes are read as directory separators.
    ''' </summary>
    Public Function GetRelativeRev(ByVal BasNam As String, ByVal RelNam As String) As String
        Dim BasDir As String = Path.GetDirectoryName(BasNam.Replace("\"c, Path.DirectorySeparatorChar))
        Return Path.GetFullPath(Path.Combine(BasDir, RelNam.Replace("\"c, Path.DirectorySeparatorChar)))
    End Function

End Module
