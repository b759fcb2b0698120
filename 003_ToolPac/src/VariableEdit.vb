Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' GenVarEdt (hosts before version 19): every system variable with its value; an edited value is set at once, and
''' one the host refuses is put back as it was. Read-only variables cannot be edited.
''' </summary>
Public Class VariableEdit

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Dim VarEnm As New SystemVariableEnumerator
        While VarEnm.MoveNext
            Dim RowIdx As Integer = VarGrd.Rows.Add(VarEnm.Current.Name, Convert.ToString(Core.Application.GetSystemVariable(VarEnm.Current.Name), Globalization.CultureInfo.InvariantCulture))
            VarGrd.Rows(RowIdx).ReadOnly = VarEnm.Current.IsReadOnly
        End While
    End Sub

    Private Sub VarGrd_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles VarGrd.CellEndEdit
        Dim VarNam As String = CStr(VarGrd.Rows(e.RowIndex).Cells(0).Value)
        Try
            Core.Application.SetSystemVariable(VarNam, CStr(VarGrd.Rows(e.RowIndex).Cells(1).Value))
        Catch ex As Exception
            MsgBox("Value Refused: " & VarNam, MsgBoxStyle.Exclamation, Text)
        End Try
        VarGrd.Rows(e.RowIndex).Cells(1).Value = Convert.ToString(Core.Application.GetSystemVariable(VarNam), Globalization.CultureInfo.InvariantCulture)
    End Sub

End Class
