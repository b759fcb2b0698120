Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' The external references of the drawing with their saved paths and whether their files are found: a path edited in
''' the grid is saved, and a reference whose row was removed with Detach is detached, both on OK.
''' </summary>
Public Class XrefManager

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        For Each XrfNam As String In XrfCmdUtils.XrefNames(SupExtDatabase.ActDbs)
            XrfGrd.Rows.Add(XrfNam, SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, XrfNam, OpenMode.ForRead).PathName, File.Exists(XrfCmdUtils.XrefFile(XrfNam)))
        Next
    End Sub

    Private Sub Detach_Click(sender As Object, e As EventArgs) Handles Detach.Click
        If XrfGrd.CurrentRow IsNot Nothing Then XrfGrd.Rows.Remove(XrfGrd.CurrentRow)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim DetQty As Integer = 0, PthQty As Integer = 0
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each XrfNam As String In XrfCmdUtils.XrefNames(SupExtDatabase.ActDbs)
                Dim BlkRec As BlockTableRecord = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, XrfNam, OpenMode.ForWrite)
                Dim XrfRow As DataGridViewRow = XrfGrd.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) CStr(r.Cells(0).Value) = XrfNam)
                If XrfRow Is Nothing Then
                    SupExtDatabase.ActDbs.DetachXref(BlkRec.ObjectId) : DetQty += 1
                ElseIf CStr(XrfRow.Cells(1).Value) <> BlkRec.PathName Then
                    BlkRec.PathName = CStr(XrfRow.Cells(1).Value) : PthQty += 1
                End If
            Next
            Trn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & DetQty & " Reference(s) Detached, " & PthQty & " Path(s) Changed")
        Close()
    End Sub

End Class
