Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' GenAidRen: renames the selected registered application id; the objects holding its extended data keep it
''' under the new name.
''' </summary>
Public Class AppIdRename

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction()
            ' Names come from the keys of AppIdUsers. ACAD is compared in upper case, so it is
            ' left out in any spelling.
            AppLst.Items.AddRange(GenCmdUtils.AppIdUsers(Trx, ActDbs).Keys.Where(Function(Nam) Nam.ToUpper <> "ACAD").OrderBy(Function(Nam) Nam).ToArray)
            Trx.Commit()
        End Using
    End Sub

    Private Sub AppLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles AppLst.SelectedIndexChanged
        ' Picking a name copies it into the box as a starting point for the new name.
        NewNam.Text = CStr(AppLst.SelectedItem)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim OldNam As String = CStr(AppLst.SelectedItem), NewStr As String = NewNam.Text.Trim
        ' With no item selected, CStr gives Nothing, which stops the rename here.
        If OldNam Is Nothing OrElse NewStr = "" Then MsgBox("Select An Application Id And Enter Its New Name!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction()
            Dim AppTbl As RegAppTable = CType(Trx.GetObject(ActDbs.RegAppTableId, OpenMode.ForRead), RegAppTable)
            ' Leaving inside the Using disposes the transaction without a commit, so nothing is
            ' changed.
            If AppTbl.Has(NewStr) Then MsgBox("Application Id Exists: " & NewStr, MsgBoxStyle.Exclamation, Text) : Exit Sub
            For Each EntOid As ObjectId In GenCmdUtils.AppIdUsers(Trx, ActDbs)(OldNam)
                Dim WrkObj As DBObject = Trx.GetObject(EntOid, OpenMode.ForWrite)
                ' The group of the old name is read, removed, and set again under the new name.
                Dim OldGrp As New List(Of TypedValue), InGrp As Boolean = False
                For Each TypVal As TypedValue In WrkObj.XData
                    ' A 1001 code starts an application's group, and InGrp holds until the next
                    ' 1001. For example, {1001 OLD, 1000 x, 1001 OTHER, 1070 5} gathers {1001 NEW,
                    ' 1000 x}.
                    If TypVal.TypeCode = 1001 Then InGrp = String.Equals(CStr(TypVal.Value), OldNam, StringComparison.OrdinalIgnoreCase)
                    If InGrp Then OldGrp.Add(If(TypVal.TypeCode = 1001, New TypedValue(1001, NewStr), TypVal))
                Next
                ' Setting only the name clears that application's data from the object; groups of
                ' other applications stay.
                WrkObj.XData = New ResultBuffer(New TypedValue(1001, OldNam))
                ' The gathered group is then written back under the new name.
                WrkObj.XData = New ResultBuffer(OldGrp.ToArray)
            Next
            ' The table record is renamed last, once every object's data has been moved.
            CType(Trx.GetObject(AppTbl(OldNam), OpenMode.ForWrite), RegAppTableRecord).Name = NewStr
            Trx.Commit()
        End Using
        EchoString(ActEdt, "DS> Application Id Renamed: " & OldNam & " -> " & NewStr)
        DialogResult = DialogResult.OK
    End Sub

End Class
