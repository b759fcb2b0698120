Imports System.Globalization
Imports Microsoft.Win32

''' <summary>
''' Settings in the current user's registry under Software\App\Section (e.g.
''' HKEY_CURRENT_USER\Software\ToolPac\AppGenSet), one named value per setting. Values are
''' stored as text (numbers in invariant culture) and read back as the type of the default.
''' </summary>
Public Module GenRegistry

    Private Function RegPath(ByVal AppNam As String, ByVal SecNam As String) As String
        Return "Software\" & AppNam & "\" & SecNam
    End Function

    ''' <summary>
    ''' The stored value converted to the type of DefVal, or DefVal when the value is missing or
    ''' does not convert. A Boolean also reads a number (non-zero is True).
    ''' </summary>
    Public Function RegGetValue(Of T)(ByVal AppNam As String, ByVal SecNam As String, ByVal KeyNam As String, ByVal DefVal As T) As T
        Dim RawVal As Object
        Using RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey(RegPath(AppNam, SecNam))
            If RegKey Is Nothing Then Return DefVal
            RawVal = RegKey.GetValue(KeyNam)
        End Using
        If RawVal Is Nothing Then Return DefVal
        Dim RawStr As String = Convert.ToString(RawVal, CultureInfo.InvariantCulture)
        Try
            If DefVal Is Nothing OrElse TypeOf DefVal Is String Then Return CType(CObj(RawStr), T)
            Dim DblVal As Double
            If TypeOf DefVal Is Boolean AndAlso Double.TryParse(RawStr, NumberStyles.Float, CultureInfo.InvariantCulture, DblVal) Then Return CType(CObj(DblVal <> 0), T)
            Return CType(Convert.ChangeType(RawStr, DefVal.GetType, CultureInfo.InvariantCulture), T)
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            Return DefVal
        End Try
    End Function

    ''' <summary>Stores Value as text (invariant culture; Nothing as "").</summary>
    Public Sub RegPutValue(ByVal AppNam As String, ByVal SecNam As String, ByVal KeyNam As String, ByVal Value As Object)
        Using RegKey As RegistryKey = Registry.CurrentUser.CreateSubKey(RegPath(AppNam, SecNam))
            RegKey.SetValue(KeyNam, If(Convert.ToString(Value, CultureInfo.InvariantCulture), ""))
        End Using
    End Sub

    ''' <summary>All values of the section as name/text pairs sorted by name; empty when the section is missing.</summary>
    Public Function RegDictionary(ByVal AppNam As String, ByVal SecNam As String) As SortedDictionary(Of String, String)
        Dim RegDic As New SortedDictionary(Of String, String)
        Using RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey(RegPath(AppNam, SecNam))
            If RegKey Is Nothing Then Return RegDic
            For Each ValNam As String In RegKey.GetValueNames
                RegDic(ValNam) = Convert.ToString(RegKey.GetValue(ValNam), CultureInfo.InvariantCulture)
            Next
        End Using
        Return RegDic
    End Function

End Module
