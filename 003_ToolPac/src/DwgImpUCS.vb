''' <summary>Imports named UCSs from another drawing (see DwgImpSym).</summary>
Public Class DwgImpUCS
    Inherits DwgImpSym

    Public Sub New()
        MyBase.New("UCS", Function(DwgDat) DwgDat.UcsTableId)
    End Sub
End Class
