Public Module GenExtents

    ''' <summary>
    ''' A plain box given by its lowest and highest corner.
    ''' </summary>
    Public Class Extents
        Public MinPnt As PointX
        Public MaxPnt As PointX

        Public Sub New(ByVal LowPnt As PointX, ByVal UppPnt As PointX)
            MinPnt = LowPnt
            MaxPnt = UppPnt
        End Sub
    End Class

End Module
