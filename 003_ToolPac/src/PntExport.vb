Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' GenPtsExp: writes the points of model space to a text file, one "x,y,z" line each (comma, tab or space
''' between, in the drawing's decimal places), the file GenPtsImp reads back.
''' </summary>
Public Class PntExport
    ''' <summary>
    ''' Registry section (under "ToolPac") holding the output file and delimiter choice.
    ''' </summary>
    Private ObjKey As String = "GenPtsExp"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        OutFil.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "OutFil", "")
        ' The stored index selects from the delimiters comma, tab and space, in the order
        ' Accept_Click indexes them.
        DelCbo.SelectedIndex = GenRegistry.RegGetValue("ToolPac", ObjKey, "DelIdx", 0)
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "OutFil", OutFil.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "DelIdx", DelCbo.SelectedIndex)
    End Sub

    Private Sub OutBrw_Click(sender As Object, e As EventArgs) Handles OutBrw.Click
        Using SavDlg As New SaveFileDialog With {.Filter = "Point Files (*.txt;*.csv;*.xyz)|*.txt;*.csv;*.xyz", .Title = "Point File", .FileName = OutFil.Text}
            If SavDlg.ShowDialog() = DialogResult.OK Then OutFil.Text = SavDlg.FileName
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If OutFil.Text.Trim = "" Then MsgBox("Point File Missing!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' NumFmt is "F" plus the drawing's decimal places: with 3 places a coordinate 1.23456 is
        ' written as "1.235".
        Dim DelStr As String = {",", vbTab, " "}(DelCbo.SelectedIndex), NumFmt As String = "F" & SupExtEditor.Decimals(ActEdt)
        Dim LinLst As New List(Of String)
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction()
            ' Every model-space entity is opened, but only DBPoint objects produce lines.
            For Each EntOid As ObjectId In SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForRead)
                Dim WrkPnt As DBPoint = TryCast(Trx.GetObject(EntOid, OpenMode.ForRead), DBPoint)
                If WrkPnt Is Nothing Then Continue For
                ' Invariant culture keeps the decimal point a period on any locale, so a comma
                ' delimiter never collides with a decimal comma.
                LinLst.Add(String.Join(DelStr, {WrkPnt.Position.X, WrkPnt.Position.Y, WrkPnt.Position.Z}.Select(Function(Crd) Crd.ToString(NumFmt, Globalization.CultureInfo.InvariantCulture))))
            Next
            Trx.Commit()
        End Using
        ' The file is overwritten; with no points it is written empty.
        File.WriteAllLines(OutFil.Text, LinLst)
        EchoString(ActEdt, "DS> " & LinLst.Count & " Point(s) Exported [" & OutFil.Text & "]")
        DialogResult = DialogResult.OK
    End Sub

End Class
