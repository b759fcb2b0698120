' Declared in the global namespace so the unqualified ToDouble(String) calls in namespace ToolPac bind to GenStrings.
Namespace Global

    ''' <summary>Integer helpers, called qualified (GenInteger.X).</summary>
    Public Module GenInteger

        Public Function Add(ByVal Val1 As Integer, ByVal Val2 As Integer) As Integer
            Return Val1 + Val2
        End Function

        Public Function ToDouble(ByVal Val As Integer) As Double
            Return Val
        End Function

        Public Function ToSingle(ByVal Val As Integer) As Single
            Return Val
        End Function

    End Module

End Namespace
