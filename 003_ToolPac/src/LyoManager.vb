Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Palette of the layouts of the active drawing in tab order: New and Rename take the typed name, Delete removes the
''' selected layouts, Activate (or a double click) makes the selected one current. The list follows layout switches.
''' </summary>
Public Class LyoManager

    Public Sub New()
        InitializeComponent()
        AddHandler LayoutManager.Current.LayoutSwitched, Sub(s, e) LyoFill()
        LyoFill()
    End Sub

    Private Sub LyoManager_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Visible Then LyoFill()
    End Sub

    Private Sub LyoFill()
        LyoLst.Items.Clear()
        If Application.DocumentManager.MdiActiveDocument Is Nothing Then Exit Sub
        LyoLst.Items.AddRange(LyoCmdUtils.LayoutNames(True).ToArray)
        LyoLst.SelectedItem = LayoutManager.Current.CurrentLayout
    End Sub

    ' Runs the change with the drawing locked, as a palette must, then lists the layouts again.
    Private Sub LyoDo(ByVal LyoAct As Action)
        Using DocLck As DocumentLock = SupExtEditor.ActEdt.Document.LockDocument
            LyoAct()
        End Using
        LyoFill()
    End Sub

    Private Function NewName() As String
        If Not SupExtEditor.ValidName(SupExtEditor.ActEdt, LyoNam.Text.Trim) OrElse LyoNam.Text.Trim = "" OrElse LyoLst.FindStringExact(LyoNam.Text.Trim) >= 0 Then
            MsgBox("Enter a new valid Layout Name!", MsgBoxStyle.Exclamation, "ToolPac Layouts")
            Return Nothing
        End If
        Return LyoNam.Text.Trim
    End Function

    Private Sub LyoAdd_Click(sender As Object, e As EventArgs) Handles LyoAdd.Click
        Dim LyoNew As String = NewName()
        If LyoNew IsNot Nothing Then LyoDo(Sub() LayoutManager.Current.CreateLayout(LyoNew))
    End Sub

    Private Sub LyoRen_Click(sender As Object, e As EventArgs) Handles LyoRen.Click
        Dim LyoOld As String = CStr(LyoLst.SelectedItem)
        If LyoOld Is Nothing OrElse LyoOld = "Model" Then Exit Sub
        Dim LyoNew As String = NewName()
        If LyoNew IsNot Nothing Then LyoDo(Sub() LayoutManager.Current.RenameLayout(LyoOld, LyoNew))
    End Sub

    Private Sub LyoDel_Click(sender As Object, e As EventArgs) Handles LyoDel.Click
        Dim LyoSel As List(Of String) = LyoLst.SelectedItems.Cast(Of String).Where(Function(LyoNam) LyoNam <> "Model").ToList
        LyoDo(Sub() LyoSel.ForEach(Sub(LyoNam) LayoutManager.Current.DeleteLayout(LyoNam)))
    End Sub

    Private Sub LyoAct_Click(sender As Object, e As EventArgs) Handles LyoAct.Click, LyoLst.DoubleClick
        If LyoLst.SelectedItem IsNot Nothing Then LayoutManager.Current.CurrentLayout = CStr(LyoLst.SelectedItem)
    End Sub

End Class
