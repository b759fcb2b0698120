Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Fills the picked annotations, one pick at a time, with prefix, number and suffix, the number growing by the increment
''' after each; Enter ends the picks and the next number is kept as the start of the next run.
''' </summary>
Public Class AnnIncrFill
    Private ObjKey As String = "AnnIncFil"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        PreStr.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "PreStr", "")
        StaVal.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "StaVal", "1")
        IncVal.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "IncVal", "1")
        SufStr.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "SufStr", "")
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim NumVal As Integer, StpVal As Integer
        ' Both values must parse as whole numbers. A negative increment counts down, for example
        ' start 10 with increment -2 gives 10, 8, 6.
        If Not Integer.TryParse(StaVal.Text, NumVal) OrElse Not Integer.TryParse(IncVal.Text, StpVal) Then MsgBox("Start and Increment Must Be Whole Numbers!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Opacity = 0
        Do
            ' AllowNone lets Enter return None, which ends the loop the same way Cancel does.
            Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Pick Annotation for " & PreStr.Text & NumVal & SufStr.Text & " (Enter to end):") With {.AllowNone = True}
            Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
            If EntRes.Status <> PromptStatus.OK Then Exit Do
            ' Each pick has its own transaction, so earlier fills stay committed whatever happens
            ' later.
            Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim WrkEnt As Entity = ThisTrx.GetObject(EntRes.ObjectId, OpenMode.ForWrite)
                If HasText(WrkEnt) Then
                    SetText(WrkEnt, PreStr.Text & NumVal & SufStr.Text)
                    ' The number moves on only after a fill, so a pick on an object without text
                    ' leaves the number for the next pick.
                    NumVal += StpVal
                Else
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Object Has No Text!")
                End If
                ThisTrx.Commit()
            End Using
        Loop
        GenRegistry.RegPutValue("ToolPac", ObjKey, "PreStr", PreStr.Text)
        ' The next unused number is stored as the start. For example, start 1, increment 1 and
        ' three fills store 4, so the next run continues the sequence.
        GenRegistry.RegPutValue("ToolPac", ObjKey, "StaVal", NumVal.ToString)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "IncVal", IncVal.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "SufStr", SufStr.Text)
        Close()
    End Sub

End Class
