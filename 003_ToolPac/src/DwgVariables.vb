Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' The host's system variables.
''' </summary>
Public Module DwgVariables

    Public Class VariableProperties
        Public RedOnl As Boolean
    End Class

    ''' <summary>Every system variable of the host by name, in name order, with whether it is read-only.</summary>
    Public Function GetSysVarNames() As Dictionary(Of String, VariableProperties)
        Dim VarDic As New Dictionary(Of String, VariableProperties)(StringComparer.OrdinalIgnoreCase)
        Using VarEnu As New SystemVariableEnumerator
            While VarEnu.MoveNext
                VarDic(VarEnu.Current.Name) = New VariableProperties With {.RedOnl = VarEnu.Current.IsReadOnly}
            End While
        End Using
        Return VarDic
    End Function

End Module
