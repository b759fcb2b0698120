Public Module GenColor

    ''' <summary>
    ''' True when red, green and blue each differ by no more than the tolerance, e.g. (250,250,250)
    ''' is similar to white with a tolerance of 20.
    ''' </summary>
    Public Function IsSimilar(ByVal ClrOne As Color, ByVal ClrTwo As Color, ByVal ClrTol As Byte) As Boolean
        Return Math.Abs(CInt(ClrOne.R) - ClrTwo.R) <= ClrTol AndAlso Math.Abs(CInt(ClrOne.G) - ClrTwo.G) <= ClrTol AndAlso _
            Math.Abs(CInt(ClrOne.B) - ClrTwo.B) <= ClrTol
    End Function

End Module
