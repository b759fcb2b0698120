Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Quick layer states: Save keeps the state of every layer (on, frozen, locked, plot, colour, linetype, lineweight)
''' under the typed name; Restore brings the picked one back. The names saved here are listed from the settings.
''' </summary>
Public Class LayStateQsave
    Private Const ObjKey As String = "LayStaQui"
    Private Const StaMsk As Integer = 1023

    Private Sub LayStateQsave_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt()) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        StaNam.Items.AddRange(GenRegistry.RegGetValue("ToolPac", ObjKey, "StaLst", "").Split({"|"c}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    Private Sub StaSav_Click(sender As Object, e As EventArgs) Handles StaSav.Click
        If StaNam.Text.Trim = "" Then
            MsgBox("Enter a Layer State Name!", MsgBoxStyle.Exclamation, Text)
            Exit Sub
        End If
        Using LayMgr As LayerStateManager = SupExtDatabase.ActDbs.LayerStateManager
            ' A state of that name is replaced: the manager saves no name twice.
            If LayMgr.HasLayerState(StaNam.Text.Trim) Then LayMgr.DeleteLayerState(StaNam.Text.Trim)
            LayMgr.SaveLayerState(StaNam.Text.Trim, CType(StaMsk, LayerStateMasks), ObjectId.Null)
        End Using
        If StaNam.FindStringExact(StaNam.Text.Trim) < 0 Then StaNam.Items.Add(StaNam.Text.Trim)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "StaLst", String.Join("|", StaNam.Items.Cast(Of String)))
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Layer State Saved: " & StaNam.Text.Trim, True)
        Close()
    End Sub

    Private Sub StaRes_Click(sender As Object, e As EventArgs) Handles StaRes.Click
        Using LayMgr As LayerStateManager = SupExtDatabase.ActDbs.LayerStateManager
            If Not LayMgr.HasLayerState(StaNam.Text.Trim) Then
                MsgBox("Layer State not found: " & StaNam.Text, MsgBoxStyle.Exclamation, Text)
                Exit Sub
            End If
            LayMgr.RestoreLayerState(StaNam.Text.Trim, ObjectId.Null, 0, CType(StaMsk, LayerStateMasks))
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Layer State Restored: " & StaNam.Text.Trim, True)
        Close()
    End Sub

End Class
