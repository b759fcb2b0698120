''' <summary>
''' Pastes the drawing properties DwgPrpCpy kept into the active drawing: every property is
''' listed checked, and OK sets the checked ones.
''' </summary>
Public Class DwgPropsPaste

    Dim ObjKey As String = "DwgPrpPst"
    Dim PrpLst As List(Of (Nam As String, Val As String, Cus As Boolean)) = DwgCmdUtils.PropsCopied()

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        For Each PrpItm In PrpLst
            PrpChk.Items.Add(PrpItm.Nam & If(PrpItm.Cus, " (custom)", "") & " = " & PrpItm.Val.Replace(vbCrLf, " "), True)
        Next
        ' OK stays disabled while nothing was copied.
        Accept.Enabled = PrpLst.Count > 0
        SrcLab.Text = If(PrpLst.Count > 0, "Copied from: " & GenRegistry.RegGetValue("ToolPac", "DwgPrpCpy", "DwgNam", ""), "Nothing copied, run DwgPrpCpy first.")
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim SetLst = PrpChk.CheckedIndices.Cast(Of Integer).Select(Function(PrpIdx) PrpLst(PrpIdx)).ToList
        DwgCmdUtils.PropsWrite(SupExtEditor.ActDwg, SetLst)
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & SetLst.Count & " properties pasted.")
        Close()
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

End Class
