''' <summary>Detaches the checked external references at once, their inserts with them: the references' detach dialog.</summary>
Public Class XrefDetach
    Inherits BlkDetach

    Public Sub New()
        MyBase.New()
        Name = "XrefDetach"
        Text = "ToolPac Detach Multiple References"
    End Sub

End Class
