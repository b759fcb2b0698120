Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>Quick layout select: lists the layouts in tab order; OK (or a double click) makes the picked one current.</summary>
Public Class LyoSelect

    Private Sub LyoSelect_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt()) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        LyoLst.Items.AddRange(LyoCmdUtils.LayoutNames(True).ToArray)
        LyoLst.SelectedItem = LayoutManager.Current.CurrentLayout
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click, LyoLst.DoubleClick
        If LyoLst.SelectedItem IsNot Nothing Then LayoutManager.Current.CurrentLayout = CStr(LyoLst.SelectedItem)
        Close()
    End Sub

End Class
