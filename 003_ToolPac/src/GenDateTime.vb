''' <summary>
''' Date and time helpers.
''' </summary>
Public Module GenDateTime

    ''' <summary>
    ''' A 16-digit stamp yyyyMMddHHmmssff of the time given, or of now when none is given, for unique
    ''' names that sort in time order.
    ''' </summary>
    Public Function DateTimeKey(Optional ByVal KeyDat As Date = Nothing) As String
        If KeyDat = Date.MinValue Then KeyDat = Now
        Return KeyDat.ToString("yyyyMMddHHmmssff", Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
