''' <summary>
''' Floating pick list palette: lines kept in the settings (commands, values, text) that a double click sends to the
''' command line of the active drawing. Add puts the typed line in the list, Remove takes the selected one out.
''' </summary>
Public Class DisFltPickList

    Public Sub New()
        InitializeComponent()
        For Each PikStr As String In GenRegistry.RegGetValue("ToolPac", "DisFltPik", "PikLst", "").Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
            PikLst.Items.Add(PikStr)
        Next
    End Sub

    Private Sub PikSave()
        GenRegistry.RegPutValue("ToolPac", "DisFltPik", "PikLst", String.Join("|", PikLst.Items.Cast(Of String)))
    End Sub

    Private Sub PikAdd_Click(sender As Object, e As EventArgs) Handles PikAdd.Click
        If PikTxt.Text.Trim = "" OrElse PikLst.Items.Contains(PikTxt.Text) Then Exit Sub
        PikLst.Items.Add(PikTxt.Text)
        PikTxt.Clear()
        PikSave()
    End Sub

    Private Sub PikDel_Click(sender As Object, e As EventArgs) Handles PikDel.Click
        If PikLst.SelectedIndex < 0 Then Exit Sub
        PikLst.Items.RemoveAt(PikLst.SelectedIndex)
        PikSave()
    End Sub

    Private Sub PikLst_DoubleClick(sender As Object, e As EventArgs) Handles PikLst.DoubleClick
        If PikLst.SelectedItem Is Nothing Then Exit Sub
        SupExtEditor.SendCommand(SupExtEditor.ActEdt, CStr(PikLst.SelectedItem) & vbLf, True, False, True)
    End Sub

End Class
