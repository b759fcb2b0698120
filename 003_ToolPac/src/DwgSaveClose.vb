Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Saves (FrmOpt "Save") or closes (FrmOpt "Close") the open drawings ticked in the list. Only
''' drawings with a file are listed to save. The current drawing runs the command, so it is not
''' listed to close; a drawing never saved has no file to save to and stays open when changes are
''' to be saved.
''' </summary>
Public Class DwgSaveClose

    Private ObjKey As String = "DwgSavCls"
    Private IsClose As Boolean = AppSupport.FrmOpt = "Close"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Text = If(IsClose, "ToolPac Close Drawings", "ToolPac Save Drawings")
        SavChg.Visible = IsClose
        SavChg.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "SavChg", True)
        Dim ActDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        For Each WrkDoc As Document In Core.Application.DocumentManager
            If If(IsClose, WrkDoc IsNot ActDoc, WrkDoc.IsNamedDrawing) Then DwgLst.Items.Add(WrkDoc.Name, True)
        Next
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If IsClose Then GenRegistry.RegPutValue("ToolPac", ObjKey, "SavChg", SavChg.Checked)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim DwgQty As Integer = 0
        For Each WrkDoc As Document In Core.Application.DocumentManager.Cast(Of Document).ToList
            If Not DwgLst.CheckedItems.Contains(WrkDoc.Name) Then Continue For
            If Not IsClose Then
                WrkDoc.Database.SaveAs(WrkDoc.Name, DwgVersion.Current)
            ElseIf Not SavChg.Checked Then
                WrkDoc.CloseAndDiscard()
            ElseIf WrkDoc.IsNamedDrawing Then
                WrkDoc.CloseAndSave(WrkDoc.Name)
            Else
                Continue For
            End If
            DwgQty += 1
        Next
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & DwgQty.ToString & " Drawing(s) " & If(IsClose, "Closed!", "Saved!"))
        Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Close()
    End Sub

End Class
