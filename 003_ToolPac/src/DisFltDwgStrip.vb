Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' Floating drawing strip palette: one button for each open drawing (its file name, the active one in bold); a click
''' makes that drawing active. The strip follows drawings activated (new ones are) and closed.
''' </summary>
Public Class DisFltDwgStrip

    Public Sub New()
        InitializeComponent()
        ' A new drawing is activated next, so activation alone refreshes the strip.
        AddHandler Application.DocumentManager.DocumentActivated, Sub(s, e) DwgFill(e.Document, Nothing)
        AddHandler Application.DocumentManager.DocumentToBeDestroyed, Sub(s, e) DwgFill(Nothing, e.Document)
        DwgFill(Application.DocumentManager.MdiActiveDocument, Nothing)
    End Sub

    Private Sub DwgFill(ByVal ActDoc As Document, ByVal ClsDoc As Document)
        DwgPnl.Controls.Clear()
        For Each WrkDoc As Document In Application.DocumentManager
            If WrkDoc Is ClsDoc Then Continue For
            Dim DwgBtn As New Button With {.Text = Path.GetFileName(WrkDoc.Name), .Tag = WrkDoc, .AutoSize = True, .UseMnemonic = False}
            If WrkDoc Is ActDoc Then DwgBtn.Font = New Font(Font, FontStyle.Bold)
            AddHandler DwgBtn.Click, Sub(s, e) Application.DocumentManager.MdiActiveDocument = CType(CType(s, Button).Tag, Document)
            DwgPnl.Controls.Add(DwgBtn)
        Next
    End Sub

End Class
