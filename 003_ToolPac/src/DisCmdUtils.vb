Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>Display commands: model and paper space toggled, named views restored, zooms from one prompt.</summary>
Public Module DisCmdUtils

    ''' <summary>Switches between model space and paper space (TILEMODE; the host picks the layout) and says which is current.</summary>
    Public Sub SpaceToggle()
        Dim TilMod As Short = 1 - CShort(Application.GetSystemVariable("TILEMODE"))
        Application.SetSystemVariable("TILEMODE", TilMod)
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & If(TilMod = 1, "Model Space", "Paper Space: " & CStr(Application.GetSystemVariable("CTAB"))))
    End Sub

    ''' <summary>Lists the named views of the drawing and restores the one chosen by its number.</summary>
    Public Sub ViewSelect()
        Dim Edt As Editor = SupExtEditor.ActEdt
        Dim VueDic As New SortedDictionary(Of String, ViewTableRecord)(StringComparer.OrdinalIgnoreCase)
        Using Trn As Transaction = Edt.Document.TransactionManager.StartTransaction
            For Each VueOid As ObjectId In CType(Trn.GetObject(Edt.Document.Database.ViewTableId, OpenMode.ForRead), ViewTable)
                Dim VueRec As ViewTableRecord = Trn.GetObject(VueOid, OpenMode.ForRead)
                VueDic(VueRec.Name) = VueRec
            Next
            Trn.Commit()
        End Using
        If VueDic.Count = 0 Then SupExtEditor.EchoString(Edt, "DS> No Named Views in Drawing.") : Exit Sub
        Dim IntRes As PromptIntegerResult = SupExtEditor.ListSelect(Edt, VueDic.Keys.ToList, "DS> View to Restore")
        If IntRes.Status <> PromptStatus.OK Then Exit Sub
        Edt.SetCurrentView(VueDic.Values(IntRes.Value - 1))
    End Sub

    ''' <summary>
    ''' One zoom prompt: In and Out halve or double the view size about its centre, Extents shows the whole space,
    ''' Window the two corners picked. The choice is offered first next time.
    ''' </summary>
    Public Sub ZoomCommand()
        Dim Edt As Editor = SupExtEditor.ActEdt
        Dim KeyOpt As New PromptKeywordOptions(vbLf & "DS> Zoom:")
        For Each KeyNam As String In {"In", "Out", "Extents", "Window"} : KeyOpt.Keywords.Add(KeyNam) : Next
        KeyOpt.Keywords.Default = GenRegistry.RegGetValue("ToolPac", "DisZomCmd", "ZomOpt", "Extents")
        Dim KeyRes As PromptResult = Edt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK Then Exit Sub
        GenRegistry.RegPutValue("ToolPac", "DisZomCmd", "ZomOpt", KeyRes.StringResult)
        Select Case KeyRes.StringResult
            Case "Extents"
                SupExtEditor.ZoomExtents(Edt)
            Case "Window"
                Dim PntRes As PromptPointResult = Edt.GetPoint(New PromptPointOptions(vbLf & "DS> First Corner: "))
                If PntRes.Status <> PromptStatus.OK Then Exit Sub
                Dim CorRes As PromptPointResult = Edt.GetCorner(New PromptCornerOptions(vbLf & "DS> Opposite Corner: ", PntRes.Value))
                If CorRes.Status <> PromptStatus.OK Then Exit Sub
                SupExtEditor.ZoomWindow(Edt, PntRes.Value, CorRes.Value, 0)
            Case Else
                Dim CurVue As ViewTableRecord = Edt.GetCurrentView, ZomFac As Double = If(KeyRes.StringResult = "In", 0.5, 2)
                CurVue.Height *= ZomFac : CurVue.Width *= ZomFac
                Edt.SetCurrentView(CurVue)
        End Select
    End Sub

End Module
