Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>Detaches the checked external references of the drawing at once, their inserts with them.</summary>
Public Class BlkDetach

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The dark colours are applied before the list is filled, so the form is themed when it
        ' first appears.
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' The transaction stays open while the records are read. Nothing is changed, so it is
        ' disposed without Commit.
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each BlkStr As String In SupExtDatabase.BlockList(SupExtDatabase.ActDbs, False, True)
                ' Only records flagged as coming from an external reference are listed; ordinary
                ' blocks are left out.
                If SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlkStr, OpenMode.ForRead).IsFromExternalReference Then XrfLst.Items.Add(BlkStr)
            Next
        End Using
        ' An empty list disables Accept, and MainForm_Shown reads this flag to tell the user why.
        Accept.Enabled = XrfLst.Items.Count > 0
    End Sub

    Private Sub MainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Shown runs once the form is visible, so the warning appears over the empty dialog rather
        ' than before it.
        If Not Accept.Enabled Then MsgBox("No External References Found!", MsgBoxStyle.Exclamation, Text)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If XrfLst.CheckedItems.Count = 0 Then MsgBox("Nothing Checked!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each XrfNam As String In XrfLst.CheckedItems
                ' Each checked name is looked up again, and DetachXref is given its record's
                ' ObjectId. All the detaches belong to one transaction and are committed together.
                SupExtDatabase.ActDbs.DetachXref(SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, XrfNam, OpenMode.ForRead).ObjectId)
            Next
            ThisTrx.Commit()
        End Using
        ' The form is still open here, so CheckedItems.Count still equals the number of references
        ' detached.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & XrfLst.CheckedItems.Count & " Reference(s) Detached")
        Close()
    End Sub

End Class
