Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' GenLtpMgr: the drawing's linetypes, each with the number of objects and layers drawn in it; the selected one is
''' made current, or deleted when nothing uses it (ByBlock, ByLayer, Continuous and the current one stay).
''' </summary>
Public Class LtypeManager

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        FillList()
    End Sub

    ''' <summary>Each linetype with its users: objects of every block and layers.</summary>
    Private Sub FillList()
        ' The list is rebuilt from scratch after every change, so counts and the current-linetype
        ' mark stay up to date.
        LtpLst.Items.Clear()
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction()
            Dim UseLst As New List(Of String)
            ' Every block record is walked, including model space, layouts and ordinary block
            ' definitions. Each entity adds its linetype name, which can be ByLayer or ByBlock.
            For Each BlkOid As ObjectId In CType(Trx.GetObject(ActDbs.BlockTableId, OpenMode.ForRead), BlockTable)
                UseLst.AddRange(CType(Trx.GetObject(BlkOid, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).Select(Function(EntOid) CType(Trx.GetObject(EntOid, OpenMode.ForRead), Entity).Linetype))
            Next
            For Each LayOid As ObjectId In CType(Trx.GetObject(ActDbs.LayerTableId, OpenMode.ForRead), LayerTable)
                ' Each layer adds the name of its linetype once, so layers count as users too.
                UseLst.Add(CType(Trx.GetObject(CType(Trx.GetObject(LayOid, OpenMode.ForRead), LayerTableRecord).LinetypeObjectId, OpenMode.ForRead), LinetypeTableRecord).Name)
            Next
            Dim CurNam As String = CType(Trx.GetObject(ActDbs.Celtype, OpenMode.ForRead), LinetypeTableRecord).Name
            For Each LtpNam As String In DwgSideDb.TableNames(ActDbs, ActDbs.LinetypeTableId)
                ' Names are counted without regard to case. For example, "DASHED [3] *" means
                ' three users and the current linetype.
                LtpLst.Items.Add(LtpNam & " [" & UseLst.Where(Function(UseNam) String.Equals(UseNam, LtpNam, StringComparison.OrdinalIgnoreCase)).Count & "]" & If(LtpNam = CurNam, " *", ""))
            Next
            Trx.Commit()
        End Using
    End Sub

    Private Function SelName() As String
        If LtpLst.SelectedItem Is Nothing Then Return ""
        ' Text from the last " [" onward is cut off, so "DASHED [3] *" gives "DASHED".
        Return CStr(LtpLst.SelectedItem).Substring(0, CStr(LtpLst.SelectedItem).LastIndexOf(" ["))
    End Function

    Private Sub LtpCur_Click(sender As Object, e As EventArgs) Handles LtpCur.Click
        If SelName() = "" Then Exit Sub
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction()
            ' Setting Celtype changes the linetype given to new objects, and the refill then moves
            ' the star to it.
            ActDbs.Celtype = CType(Trx.GetObject(ActDbs.LinetypeTableId, OpenMode.ForRead), LinetypeTable)(SelName)
            Trx.Commit()
        End Using
        FillList()
    End Sub

    Private Sub LtpDel_Click(sender As Object, e As EventArgs) Handles LtpDel.Click
        If SelName() = "" Then Exit Sub
        ' The current linetype's item ends in " [n] *", never " [0]", so it is refused here along
        ' with the three fixed names.
        If Not CStr(LtpLst.SelectedItem).EndsWith(" [0]") OrElse {"BYBLOCK", "BYLAYER", "CONTINUOUS"}.Contains(SelName.ToUpper) Then
            MsgBox("Linetype In Use: " & SelName(), MsgBoxStyle.Exclamation, Text) : Exit Sub
        End If
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction()
            ' The record is opened for write only at this point, after the checks have passed.
            Trx.GetObject(CType(Trx.GetObject(ActDbs.LinetypeTableId, OpenMode.ForRead), LinetypeTable)(SelName), OpenMode.ForWrite).Erase()
            Trx.Commit()
        End Using
        ' SelName still reads the old selection here because the list is only refilled afterwards.
        EchoString(ActEdt, "DS> Linetype Deleted: " & SelName())
        FillList()
    End Sub

End Class
