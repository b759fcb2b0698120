Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>The section properties of two closed polyline profiles side by side, with the second less the first.</summary>
Public Class InqPstComp
    ''' <summary>
    ''' Two slots that last as long as the form: index 0 holds the first profile's properties and
    ''' index 1 the second. Each button replaces only its own slot, so either side can be picked
    ''' again.
    ''' </summary>
    Private PrpSet(1) As Dictionary(Of String, Double)

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        For Each ColHdr As String In {"Property", "First", "Second", "Difference"}
            CmpGrd.Columns.Add("Cmp" & ColHdr, ColHdr)
        Next
    End Sub

    Private Sub PrfSel_Click(sender As Object, e As EventArgs) Handles FstSel.Click, SecSel.Click
        ' Both buttons share this handler; the sender decides which slot is filled.
        Dim SetIdx As Integer = If(sender Is FstSel, 0, 1)
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select " & If(SetIdx = 0, "First", "Second") & " Closed Polyline Profile: ")
        EntOpt.SetRejectMessage(vbLf & "DS> Select a polyline only !")
        ' True makes the class match exact, so only Polyline itself is accepted, not derived
        ' types.
        EntOpt.AddAllowedClass(GetType(Polyline), True)
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PrpLst As Dictionary(Of String, Double) = InqCmdUtils.ProfileData(CType(ThisTrx.GetObject(EntRes.ObjectId, OpenMode.ForRead), Polyline))
            ThisTrx.Commit()
            ' When ProfileData gives Nothing, the slot keeps its previous value and the grid is
            ' not redrawn.
            If PrpLst Is Nothing Then MsgBox("The profile must be closed and have an area!", MsgBoxStyle.Exclamation, Text) : Exit Sub
            PrpSet(SetIdx) = PrpLst
        End Using
        CmpGrd.Rows.Clear()
        ' Row names come from the first filled slot, which exists because a slot was just set.
        ' Both sets are read with the same keys. Difference is shown only when both are filled, as
        ' second less first: areas 120 and 150 give 30.
        For Each PrpNam As String In PrpSet.First(Function(WrkSet) WrkSet IsNot Nothing).Keys
            Dim PrpVal = Function(Idx As Integer) If(PrpSet(Idx) Is Nothing, "", InqCmdUtils.Fmt(PrpSet(Idx)(PrpNam)))
            CmpGrd.Rows.Add(PrpNam, PrpVal(0), PrpVal(1), If(PrpSet.Contains(Nothing), "", InqCmdUtils.Fmt(PrpSet(1)(PrpNam) - PrpSet(0)(PrpNam))))
        Next
    End Sub

End Class
