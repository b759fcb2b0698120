''' <summary>Imports named views from another drawing (see DwgImpSym).</summary>
Public Class DwgImpView
    Inherits DwgImpSym

    Public Sub New()
        MyBase.New("View", Function(DwgDat) DwgDat.ViewTableId)
    End Sub
End Class
