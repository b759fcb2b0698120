''' <summary>Floating number pad palette: the keyboard palette with the keys of numbers, coordinates and angles.</summary>
Public Class DisFltNumPad
    Inherits DisFltKeyboard

    Public Sub New()
        MyBase.New("789@|456<|123,|0.-|")
        Name = "DisFltNumPad"
    End Sub

End Class
