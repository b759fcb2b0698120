Imports System.IO

''' <summary>Hands the files of the checked external references to AppSupport.OpnCol, which XrfOpnDwg then opens.</summary>
Public Class XrefOpen

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        XrfLst.Items.AddRange(XrfCmdUtils.XrefNames(SupExtDatabase.ActDbs).ToArray)
        ' With no references in the drawing, Accept stays disabled.
        Accept.Enabled = XrfLst.Items.Count > 0
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Nothing checked: a warning, and the form stays open.
        If XrfLst.CheckedItems.Count = 0 Then MsgBox("Nothing Checked!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        For Each XrfNam As String In XrfLst.CheckedItems
            Dim XrfFil As String = XrfCmdUtils.XrefFile(XrfNam)
            ' Only files found on disk are queued; missing ones are reported and skipped.
            If File.Exists(XrfFil) Then AppSupport.OpnCol.Add(XrfFil) Else SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Skipped, Drawing Missing: " & XrfFil)
        Next
        ' The form closes with the queued files left in OpnCol.
        Close()
    End Sub

End Class
