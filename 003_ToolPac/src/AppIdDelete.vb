Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' GenAidDel: deletes the ticked registered application ids and strips their extended data from every object
''' that holds it. Each name shows the number of objects using it; ACAD, which the host itself needs, is not listed.
''' </summary>
Public Class AppIdDelete

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction()
            For Each UseKvp As KeyValuePair(Of String, List(Of ObjectId)) In GenCmdUtils.AppIdUsers(Trx, ActDbs).OrderBy(Function(Kvp) Kvp.Key)
                If UseKvp.Key.ToUpper <> "ACAD" Then AppLst.Items.Add(UseKvp.Key & " [" & UseKvp.Value.Count & "]")
            Next
            Trx.Commit()
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If AppLst.CheckedItems.Count = 0 Then MsgBox("No Application Id Selected!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction()
            Dim UseDic As Dictionary(Of String, List(Of ObjectId)) = GenCmdUtils.AppIdUsers(Trx, ActDbs)
            Dim AppTbl As RegAppTable = CType(Trx.GetObject(ActDbs.RegAppTableId, OpenMode.ForRead), RegAppTable)
            For Each ItmStr As String In AppLst.CheckedItems
                Dim AppNam As String = ItmStr.Substring(0, ItmStr.LastIndexOf(" ["))
                ' The name alone, without data, removes the application's data from the object.
                For Each EntOid As ObjectId In UseDic(AppNam)
                    Trx.GetObject(EntOid, OpenMode.ForWrite).XData = New ResultBuffer(New TypedValue(1001, AppNam))
                Next
                Trx.GetObject(AppTbl(AppNam), OpenMode.ForWrite).Erase()
                EchoString(ActEdt, "DS> Application Id Deleted: " & AppNam)
            Next
            Trx.Commit()
        End Using
        DialogResult = DialogResult.OK
    End Sub

End Class
