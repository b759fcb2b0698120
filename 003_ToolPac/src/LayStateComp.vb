Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Layer state compare: lists, for the layer state named, each layer setting (on, frozen, locked, colour, plot) that
''' differs from the drawing now. The state is read by restoring it in a transaction that is then undone.
''' </summary>
Public Class LayStateComp
    ''' <summary>
    ''' The order of these names matches the order of the array built in LaySettings, and
    ''' StaCmp_Click pairs the two by index.
    ''' </summary>
    Private ReadOnly PrpNam As String() = {"On", "Frozen", "Locked", "Color", "Plot"}

    Private Sub LayStateComp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt()) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' The state names are the ones that the quick layer state form saved under the same
        ' settings key. Empty pieces are dropped, so "A||B" lists only A and B.
        StaNam.Items.AddRange(GenRegistry.RegGetValue("ToolPac", "LayStaQui", "StaLst", "").Split({"|"c}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    ' The settings of every layer, in the order of PrpNam.
    Private Function LaySettings() As Dictionary(Of String, String())
        Dim LaySet As New Dictionary(Of String, String())
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each LayId As ObjectId In CType(SupExtDatabase.ActDbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)
                Dim LayRec As LayerTableRecord = LayId.GetObject(OpenMode.ForRead)
                ' Every setting is kept as text ("True"/"False" or the colour index digits), so
                ' the comparison in StaCmp_Click is a plain string equality. The "On" value is the
                ' negation of IsOff.
                LaySet(LayRec.Name) = {CStr(Not LayRec.IsOff), CStr(LayRec.IsFrozen), CStr(LayRec.IsLocked), CStr(LayRec.Color.ColorIndex), CStr(LayRec.IsPlottable)}
            Next
        End Using
        Return LaySet
    End Function

    Private Sub StaCmp_Click(sender As Object, e As EventArgs) Handles StaCmp.Click
        DifLst.Items.Clear()
        Dim StaSet As Dictionary(Of String, String())
        Using LayMgr As LayerStateManager = SupExtDatabase.ActDbs.LayerStateManager
            If Not LayMgr.HasLayerState(StaNam.Text.Trim) Then
                MsgBox("Layer State not found: " & StaNam.Text, MsgBoxStyle.Exclamation, Text)
                Exit Sub
            End If
            ' The present settings are read before the restore, so they still hold what the
            ' drawing has now.
            Dim CurSet As Dictionary(Of String, String()) = LaySettings()
            Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                LayMgr.RestoreLayerState(StaNam.Text.Trim, ObjectId.Null, 0, CType(1023, LayerStateMasks))
                StaSet = LaySettings()
                ' Aborting rolls back the restore, so the drawing keeps its present settings after
                ' the state's values have been read.
                Trn.Abort()
            End Using
            For Each LayNam As String In CurSet.Keys
                For PrpIdx As Integer = 0 To PrpNam.Length - 1
                    ' For example, a layer "Walls" that is on now but off in the state adds the
                    ' line "Walls: On True -> False".
                    If CurSet(LayNam)(PrpIdx) <> StaSet(LayNam)(PrpIdx) Then
                        DifLst.Items.Add(LayNam & ": " & PrpNam(PrpIdx) & " " & CurSet(LayNam)(PrpIdx) & " -> " & StaSet(LayNam)(PrpIdx))
                    End If
                Next
            Next
        End Using
        ' An empty list after the loop means every compared setting matched.
        If DifLst.Items.Count = 0 Then DifLst.Items.Add("No Differences")
    End Sub

End Class
