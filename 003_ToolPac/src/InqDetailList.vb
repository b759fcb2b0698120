Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>Every readable property of a picked object with its value, by name.</summary>
Public Class InqDetailList

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        DetGrd.Columns.Add("DetPrp", "Property")
        DetGrd.Columns.Add("DetVal", "Value")
    End Sub

    ''' <summary>
    ''' The form is hidden while the user picks and shown again before the result is checked. A
    ''' cancelled pick therefore returns to the form with the previous list kept.
    ''' </summary>
    Private Sub ObjSel_Click(sender As Object, e As EventArgs) Handles ObjSel.Click
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(New PromptEntityOptions(vbLf & "DS> Select Object to List: "))
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        DetGrd.Rows.Clear()
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim Ent As Entity = CType(ThisTrx.GetObject(EntRes.ObjectId, OpenMode.ForRead), Entity)
            ' The title shows the object's runtime type name and its handle.
            Text = "ToolPac Object Detail List [" & Ent.GetType.Name & " " & Ent.Handle.ToString & "]"
            ' Only readable properties without index parameters are listed, because GetValue with
            ' no index arguments cannot read an indexer. Rows are sorted by property name.
            For Each Prp As Reflection.PropertyInfo In Ent.GetType.GetProperties.Where(Function(WrkPrp) WrkPrp.CanRead AndAlso WrkPrp.GetIndexParameters.Length = 0).OrderBy(Function(WrkPrp) WrkPrp.Name)
                ' A property the object cannot give (not applicable to it) is left out.
                Try
                    ' Convert.ToString turns a Nothing value into an empty string, so such a
                    ' property still gets a row with a blank value.
                    DetGrd.Rows.Add(Prp.Name, Convert.ToString(Prp.GetValue(Ent)))
                Catch ex As Exception
                End Try
            Next
            ThisTrx.Commit()
        End Using
    End Sub

End Class
