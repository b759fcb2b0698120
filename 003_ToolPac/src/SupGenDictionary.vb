''' <summary>Dictionary conversions; both overloads live here so unqualified ToDictionary calls resolve.</summary>
Public Module SupGenDictionary

    ''' <summary>A plain dictionary with the same pairs, added in the sorted key order.</summary>
    Public Function ToDictionary(ByVal SrtDic As SortedDictionary(Of String, String)) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String)(SrtDic)
    End Function

    ''' <summary>Each distinct item of StrLst as a key, in list order, every one with the value ValStr.</summary>
    Public Function ToDictionary(ByVal StrLst As List(Of String), ByVal ValStr As String) As Dictionary(Of String, String)
        Dim OutDic As New Dictionary(Of String, String)
        For Each KeyStr As String In StrLst
            If Not OutDic.ContainsKey(KeyStr) Then OutDic.Add(KeyStr, ValStr)
        Next
        Return OutDic
    End Function

End Module
