Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The drawing's block definitions: the selected one is renamed to the name typed below the list, or deleted when
''' no insert uses it.
''' </summary>
Public Class BlkDefManager

    ''' <summary>
    ''' The list can only be filled after InitializeComponent has created DefLst, so the dialog
    ''' opens already showing the drawing's definitions.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        DefFill()
    End Sub

    Private Sub DefFill()
        ' Clearing first lets DefFill run again after a rename or delete without listing any name
        ' twice.
        DefLst.Items.Clear()
        DefLst.Items.AddRange(BlockList(ActDbs, False, False).ToArray)
    End Sub

    Private Sub DefLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DefLst.SelectedIndexChanged
        ' The selected name goes into the edit box as the starting point for a rename, and any
        ' message left from an earlier action is cleared.
        NewNam.Text = DefLst.Text
        DefMsg.Text = ""
    End Sub

    Private Sub DefRen_Click(sender As Object, e As EventArgs) Handles DefRen.Click
        If DefLst.SelectedIndex < 0 Then Exit Sub
        ' A rename is refused when the trimmed text is blank, when ValidName rejects it, or when
        ' BlockRecByName already finds a record under the new name. That last check means a name
        ' already in use never overwrites another definition.
        If NewNam.Text.Trim = "" OrElse Not ValidName(ActEdt, NewNam.Text) OrElse BlockRecByName(ActDbs, NewNam.Text, OpenMode.ForRead) IsNot Nothing Then
            DefMsg.Text = "Name invalid or in use"
            Exit Sub
        End If
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            ' The record is opened for write inside the transaction. Without the Commit below, the
            ' new name would be dropped when the transaction is disposed.
            BlockRecByName(ActDbs, DefLst.Text, OpenMode.ForWrite).Name = NewNam.Text
            Trx.Commit()
        End Using
        DefFill()
        ' Reselecting the renamed item raises SelectedIndexChanged, which copies the name back
        ' into the edit box and clears the message.
        DefLst.SelectedItem = NewNam.Text
    End Sub

    Private Sub DefDel_Click(sender As Object, e As EventArgs) Handles DefDel.Click
        If DefLst.SelectedIndex < 0 Then Exit Sub
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim BlkRec As BlockTableRecord = BlockRecByName(ActDbs, DefLst.Text, OpenMode.ForWrite)
            ' Exiting inside the Using block disposes the transaction without Commit. The
            ' transaction is aborted, so a definition that still has inserts is never erased.
            If BlkRec.GetBlockReferenceIds(True, False).Count > 0 Then
                DefMsg.Text = "Block in use"
                Exit Sub
            End If
            BlkRec.Erase()
            Trx.Commit()
        End Using
        ' The list is only refilled when the erase was committed.
        DefFill()
    End Sub

End Class
