''' <summary>
''' Floating keyboard palette: its keys type into the line above them, Back takes the last character off, Enter
''' sends the line to the command line of the active drawing, as if typed there. "|" in the key list starts a row.
''' </summary>
Public Class DisFltKeyboard

    Public Sub New()
        Me.New("1234567890|QWERTYUIOP|ASDFGHJKL|ZXCVBNM,.@<|")
    End Sub

    Protected Sub New(ByVal KeyLst As String)
        InitializeComponent()
        For Each KeyChr As Char In KeyLst
            If KeyChr = "|"c Then KeyPnl.SetFlowBreak(KeyPnl.Controls(KeyPnl.Controls.Count - 1), True) : Continue For
            KeyAdd(KeyChr, 30)
        Next
        For Each KeyNam As String In {"Space", "Back", "Enter"} : KeyAdd(KeyNam, 60) : Next
    End Sub

    Private Sub KeyAdd(ByVal KeyNam As String, ByVal KeyWid As Integer)
        Dim KeyBtn As New Button With {.Text = KeyNam, .Width = KeyWid, .Height = 25, .Margin = New Padding(1), .UseMnemonic = False}
        AddHandler KeyBtn.Click, AddressOf Key_Click
        KeyPnl.Controls.Add(KeyBtn)
    End Sub

    Private Sub Key_Click(sender As Object, e As EventArgs)
        Select Case CType(sender, Button).Text
            Case "Space" : KeyTxt.AppendText(" ")
            Case "Back" : If KeyTxt.TextLength > 0 Then KeyTxt.Text = KeyTxt.Text.Remove(KeyTxt.TextLength - 1)
            Case "Enter"
                Dim CmdStr As String = KeyTxt.Text
                KeyTxt.Clear()
                SupExtEditor.SendCommand(SupExtEditor.ActEdt, CmdStr & vbLf, True, False, True)
            Case Else : KeyTxt.AppendText(CType(sender, Button).Text)
        End Select
    End Sub

End Class
