''' <summary>
''' Form helpers shared by the dialogs.
''' </summary>
Public Module GenForms

    ''' <summary>
    ''' Gives the form and all its controls the dark colour scheme: blue-grey as the host's newer
    ''' dark theme when UseBlu is True, neutral grey otherwise. Pictures keep their own colours.
    ''' </summary>
    Public Sub SetDark(ByVal WrkFrm As Form, ByVal UseBlu As Boolean)
        Dim BakCol As Color = If(UseBlu, Color.FromArgb(59, 68, 83), Color.FromArgb(51, 51, 51))
        Dim FldCol As Color = If(UseBlu, Color.FromArgb(34, 41, 51), Color.FromArgb(30, 30, 30))
        WrkFrm.BackColor = BakCol : WrkFrm.ForeColor = Color.Gainsboro
        SetDarkControls(WrkFrm.Controls, BakCol, FldCol)
    End Sub

    Private Sub SetDarkControls(ByVal CtlCol As Control.ControlCollection, ByVal BakCol As Color, ByVal FldCol As Color)
        For Each WrkCtl As Control In CtlCol
            If TypeOf WrkCtl Is PictureBox Then Continue For
            Dim IsFld As Boolean = TypeOf WrkCtl Is TextBoxBase OrElse TypeOf WrkCtl Is ListControl OrElse TypeOf WrkCtl Is TreeView OrElse
                                   TypeOf WrkCtl Is ListView OrElse TypeOf WrkCtl Is DataGridView OrElse TypeOf WrkCtl Is UpDownBase
            WrkCtl.BackColor = If(IsFld, FldCol, BakCol) : WrkCtl.ForeColor = Color.Gainsboro
            If TypeOf WrkCtl Is DataGridView Then
                Dim WrkGrd As DataGridView = CType(WrkCtl, DataGridView)
                WrkGrd.EnableHeadersVisualStyles = False : WrkGrd.BackgroundColor = FldCol : WrkGrd.GridColor = BakCol
                For Each CelSty As DataGridViewCellStyle In {WrkGrd.DefaultCellStyle, WrkGrd.ColumnHeadersDefaultCellStyle, WrkGrd.RowHeadersDefaultCellStyle}
                    CelSty.BackColor = If(CelSty Is WrkGrd.DefaultCellStyle, FldCol, BakCol) : CelSty.ForeColor = Color.Gainsboro
                Next
            ElseIf TypeOf WrkCtl Is ButtonBase AndAlso Not TypeOf WrkCtl Is CheckBox AndAlso Not TypeOf WrkCtl Is RadioButton Then
                CType(WrkCtl, ButtonBase).FlatStyle = FlatStyle.Flat
            End If
            SetDarkControls(WrkCtl.Controls, BakCol, FldCol)
        Next
    End Sub

End Module
