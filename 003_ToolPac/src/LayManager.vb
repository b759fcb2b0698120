Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Layer manager: one row a layer (name, on, frozen, locked); OK writes the edited names and states back to the
''' layer table. The current layer cannot be frozen and layer 0 keeps its name.
''' </summary>
Public Class LayManager

    Private Sub LayManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt()) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each LayId As ObjectId In CType(SupExtDatabase.ActDbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)
                Dim LayRec As LayerTableRecord = LayId.GetObject(OpenMode.ForRead)
                LayGrd.Rows(LayGrd.Rows.Add(LayRec.Name, Not LayRec.IsOff, LayRec.IsFrozen, LayRec.IsLocked)).Tag = LayId
            Next
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        LayGrd.EndEdit()
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim LayTbl As LayerTable = SupExtDatabase.ActDbs.LayerTableId.GetObject(OpenMode.ForRead)
            For Each LayRow As DataGridViewRow In LayGrd.Rows
                Dim LayRec As LayerTableRecord = CType(LayRow.Tag, ObjectId).GetObject(OpenMode.ForWrite)
                Dim NewNam As String = CStr(LayRow.Cells(0).Value).Trim
                If LayRec.Name <> "0" AndAlso NewNam <> LayRec.Name Then
                    ' An empty, invalid or taken name leaves the whole table as it was.
                    If NewNam = "" OrElse Not SupExtEditor.ValidName(SupExtEditor.ActEdt, NewNam) OrElse LayTbl.Has(NewNam) Then
                        MsgBox("Invalid Layer Name: " & NewNam, MsgBoxStyle.Exclamation, Text)
                        Exit Sub
                    End If
                    LayRec.Name = NewNam
                End If
                LayRec.IsOff = Not CBool(LayRow.Cells(1).Value)
                LayRec.IsFrozen = CBool(LayRow.Cells(2).Value) AndAlso LayRec.ObjectId <> SupExtDatabase.ActDbs.Clayer
                LayRec.IsLocked = CBool(LayRow.Cells(3).Value)
            Next
            Trn.Commit()
        End Using
        Close()
    End Sub

End Class
