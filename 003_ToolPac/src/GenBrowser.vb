Imports System.Text.RegularExpressions

''' <summary>
''' Web browser control helpers.
''' </summary>
Public Module GenBrowser

    ''' <summary>
    ''' The page as plain text: block ends and line breaks become CR LF, table cells are
    ''' spaced, tags and scripts are dropped and entities decoded.
    ''' </summary>
    Public Function TextString(ByVal WrkWeb As WebBrowser) As String
        Dim HtmStr As String = Regex.Replace(If(WrkWeb.DocumentText, ""), "<(script|style)[^>]*>.*?</\1\s*>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        HtmStr = Regex.Replace(HtmStr, "\s+", " ")
        HtmStr = Regex.Replace(HtmStr, "<br\s*/?>|</(p|div|tr|li|h[1-6]|table)\s*>", vbCrLf, RegexOptions.IgnoreCase)
        HtmStr = Regex.Replace(Regex.Replace(HtmStr, "</t[dh]\s*>", " ", RegexOptions.IgnoreCase), "<[^>]*>", "")
        Dim TxtLst As IEnumerable(Of String) = System.Net.WebUtility.HtmlDecode(HtmStr).Split(New String() {vbCrLf}, StringSplitOptions.None).Select(Function(s) s.Trim)
        Return String.Join(vbCrLf, TxtLst).Trim(ControlChars.Cr, ControlChars.Lf)
    End Function

End Module
