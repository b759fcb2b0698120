Imports Microsoft.Win32

''' <summary>
''' GenQuiKey: the user's quick keys, each a key and the command it stands for, kept in the plug-in's settings (one
''' value per key); OK stores the grid as it stands (rows with an empty key or command are dropped).
''' </summary>
Public Class QuickKeys
    Private ObjKey As String = "GenQuiKey"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        For Each KeyPar As KeyValuePair(Of String, String) In GenRegistry.RegDictionary("ToolPac", ObjKey)
            KeyGrd.Rows.Add(KeyPar.Key, KeyPar.Value)
        Next
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim KeyDic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each GrdRow As DataGridViewRow In KeyGrd.Rows
            If GrdRow.IsNewRow Then Continue For
            Dim KeyStr As String = Trim(CStr(GrdRow.Cells(0).Value)), CmdStr As String = Trim(CStr(GrdRow.Cells(1).Value))
            If KeyStr = "" OrElse CmdStr = "" Then Continue For
            If KeyDic.ContainsKey(KeyStr) Then MsgBox("Key Repeated: " & KeyStr, MsgBoxStyle.Exclamation, Text) : Exit Sub
            KeyDic(KeyStr) = CmdStr
        Next
        Registry.CurrentUser.DeleteSubKey("Software\ToolPac\" & ObjKey, False)
        For Each KeyPar As KeyValuePair(Of String, String) In KeyDic
            GenRegistry.RegPutValue("ToolPac", ObjKey, KeyPar.Key, KeyPar.Value)
        Next
        EchoString(ActEdt, "DS> " & KeyDic.Count & " Quick Key(s) Saved")
        DialogResult = DialogResult.OK
    End Sub

End Class
