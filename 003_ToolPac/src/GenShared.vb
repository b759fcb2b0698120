''' <summary>
''' Declares two Short-backed enumerations: one for centroid methods, one for region scopes.
''' </summary>
Module GenShared
    Public Enum CentroidMethod As Short
        Average
        Median
        Standard
        HalfExtents
        AlwaysInside
    End Enum
    '
    Public Enum RegionScope As Short
        ''' <summary>
        ''' Explicit signed values: Inner is negative, Outer positive, All zero.
        ''' </summary>
        All = 0
        Inner = -1
        Outer = 1
    End Enum
End Module
