Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>Attaches the listed drawings as external references at the origin of the current space, each named for its file.</summary>
Public Class XrefAttach

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub Browse_Click(sender As Object, e As EventArgs) Handles Browse.Click
        Using FilDia As New OpenFileDialog With {.Filter = "Drawing (*.dwg)|*.dwg", .Multiselect = True}
            If FilDia.ShowDialog(Me) = DialogResult.OK Then DwgLst.Items.AddRange(FilDia.FileNames)
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If DwgLst.Items.Count = 0 Then MsgBox("No Drawings Listed!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' XrfQty counts only the references actually attached, for the closing message.
        Dim Dbs As Database = SupExtDatabase.ActDbs, XrfQty As Integer = 0
        Using Trn As Transaction = Dbs.TransactionManager.StartTransaction
            Dim BlkTbl As BlockTable = Trn.GetObject(Dbs.BlockTableId, OpenMode.ForRead)
            For Each DwgNam As String In DwgLst.Items
                ' The block name is the file name without folder or extension: "C:\p\Site.dwg"
                ' gives "Site".
                Dim BlkNam As String = Path.GetFileNameWithoutExtension(DwgNam)
                If Not File.Exists(DwgNam) Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Skipped, Drawing Missing: " & DwgNam)
                ElseIf BlkTbl.Has(BlkNam) Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Skipped, Block Exists: " & BlkNam)
                Else
                    ' AttachXref returns the new definition's id; the insert goes at the origin
                    ' with default scale and rotation.
                    Dim XrfRef As New BlockReference(Point3d.Origin, Dbs.AttachXref(DwgNam, BlkNam))
                    SupExtEditor.ActSpc().AppendEntity(XrfRef)
                    ' Registering the new insert with the transaction lets Commit keep it.
                    Trn.AddNewlyCreatedDBObject(XrfRef, True)
                    XrfQty += 1
                End If
            Next
            ' A single Commit after the loop saves every insert together.
            Trn.Commit()
        End Using
        ' The count is reported even when every drawing was skipped.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & XrfQty & " Reference(s) Attached")
        Close()
    End Sub

End Class
