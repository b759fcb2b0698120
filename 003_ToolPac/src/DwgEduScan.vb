Imports System.IO
Imports System.Text

''' <summary>
''' Scans the listed drawings for the educational flag that older hosts (below release 20) leave in drawings made
''' with an educational product, and marks each drawing found with it.
''' </summary>
Public Class DwgEduScan

    ''' <summary>The marker text looked for in the drawing file, without regard to case.</summary>
    Private Const EduMrk As String = "EDUCATIONAL PRODUCT"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If DwgLst.PrcLst.Rows.Count = 0 Then MsgBox("Nothing to Do!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Dim EduCnt As Integer = 0
        For Each WrkRow As DataGridViewRow In DwgLst.PrcLst.Rows
            Dim DwgFil As String = CStr(WrkRow.Cells(0).Value)
            Dim MsgTxt As String = DwgSideDb.DwgSkip(DwgFil, False)
            If MsgTxt = "" Then
                ' The file is read as single bytes, so the marker is found in any drawing format.
                If Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(DwgFil)).IndexOf(EduMrk, StringComparison.OrdinalIgnoreCase) >= 0 Then
                    MsgTxt = "Educational Flag Found!" : EduCnt += 1
                Else
                    MsgTxt = "No Educational Flag"
                End If
            End If
            WrkRow.Cells(3).Value = MsgTxt
        Next
        MsgBox(EduCnt & " Educational Drawing(s) Found", MsgBoxStyle.Information, Text)
    End Sub

End Class
