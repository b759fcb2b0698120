''' <summary>
''' ImgVecSng for a selection of images.
''' </summary>
Public Class ImgVecMul
    Inherits ImgVecSng

    Public Sub New()
        MyBase.New()
        MulSel = True
        Text = "Trace Images"
    End Sub

End Class
