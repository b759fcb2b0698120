Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Merges the ticked text styles into the target style: every text, MText, attribute and multileader text of the
''' drawing (blocks included) that uses one of them is given the target, then the merged styles are erased.
''' </summary>
Public Class AnnStyleMerge
    Private ObjKey As String = "AnnStyMrg"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Both lists are filled from the same sorted names, so any existing style can be a
            ' source or the target.
            Dim StyNam As List(Of String) = SupExtDatabase.StyleDictionary(SupExtDatabase.ActDbs, False).Values.Select(Function(i) CType(ThisTrx.GetObject(i, OpenMode.ForRead), TextStyleTableRecord).Name).OrderBy(Function(n) n).ToList
            SrcLst.Items.AddRange(StyNam.ToArray)
            TrgLst.Items.AddRange(StyNam.ToArray)
        End Using
        ' The last target used is preselected; the first time it is Standard.
        TrgLst.SelectedItem = GenRegistry.RegGetValue("ToolPac", ObjKey, "TrgSty", "Standard")
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim TrgNam As String = TrgLst.Text
        ' The target is dropped from the ticked sources, compared without case, so it is never
        ' erased.
        Dim SrcNam As List(Of String) = SrcLst.CheckedItems.Cast(Of String).Where(Function(n) Not n.Equals(TrgNam, StringComparison.OrdinalIgnoreCase)).ToList
        ' Nothing changes when no target is chosen or no other ticked style remains.
        If TrgNam = "" OrElse SrcNam.Count = 0 Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Styles to Merge !!!") : Close() : Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "TrgSty", TrgNam)
        Dim ChgCnt As Integer = 0
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim StyDic As Dictionary(Of String, ObjectId) = SupExtDatabase.StyleDictionary(SupExtDatabase.ActDbs, False)
            Dim TrgOid As ObjectId = StyDic(TrgNam)
            ' Style ids are looked up by name again inside this transaction.
            Dim SrcOid As List(Of ObjectId) = SrcNam.Select(Function(n) StyDic(n)).ToList
            ' Each text object of every block, layouts included; attributes of the inserts too.
            Dim ReStyle = Sub(WrkObj As DBObject)
                              If TypeOf WrkObj Is DBText AndAlso SrcOid.Contains(DirectCast(WrkObj, DBText).TextStyleId) Then
                                  WrkObj.UpgradeOpen() : DirectCast(WrkObj, DBText).TextStyleId = TrgOid : ChgCnt += 1
                              ElseIf TypeOf WrkObj Is MText AndAlso SrcOid.Contains(DirectCast(WrkObj, MText).TextStyleId) Then
                                  WrkObj.UpgradeOpen() : DirectCast(WrkObj, MText).TextStyleId = TrgOid : ChgCnt += 1
                              ElseIf TypeOf WrkObj Is MLeader AndAlso SrcOid.Contains(DirectCast(WrkObj, MLeader).MText.TextStyleId) Then
                                  ' A multileader hands out its text as MText. The style is set on
                                  ' that and assigned back, which is how the leader takes the
                                  ' change.
                                  Dim WrkMtx As MText = DirectCast(WrkObj, MLeader).MText
                                  WrkMtx.TextStyleId = TrgOid
                                  WrkObj.UpgradeOpen() : DirectCast(WrkObj, MLeader).MText = WrkMtx : ChgCnt += 1
                              End If
                          End Sub
            ' Texts inside block definitions are changed once in the definition, and every insert
            ' of that block shows the change.
            For Each BlkOid As ObjectId In CType(ThisTrx.GetObject(SupExtDatabase.ActDbs.BlockTableId, OpenMode.ForRead), BlockTable)
                For Each EntOid As ObjectId In CType(ThisTrx.GetObject(BlkOid, OpenMode.ForRead), BlockTableRecord)
                    Dim WrkEnt As DBObject = ThisTrx.GetObject(EntOid, OpenMode.ForRead)
                    ReStyle(WrkEnt)
                    If TypeOf WrkEnt Is BlockReference Then
                        ' Attributes belong to each insert, not to the definition, so they are
                        ' walked per block reference.
                        For Each AttOid As ObjectId In DirectCast(WrkEnt, BlockReference).AttributeCollection
                            ReStyle(ThisTrx.GetObject(AttOid, OpenMode.ForRead))
                        Next
                    End If
                Next
            Next
            ' Styles are erased only after all objects have been moved to the target, so no walked
            ' object is left on an erased style.
            For Each StyOid In SrcOid
                ThisTrx.GetObject(StyOid, OpenMode.ForWrite).Erase()
            Next
            ThisTrx.Commit()
        End Using
        ' The style count is of the ticked styles other than the target. The object count includes
        ' attributes and multileaders.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & SrcNam.Count & " Style(s) Merged into " & TrgNam & ", " & ChgCnt & " Object(s) Changed")
        Close()
    End Sub

End Class
