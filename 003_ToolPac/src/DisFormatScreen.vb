Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Formats the screen to a sheet: the view shows the chosen sheet size, landscape or portrait, times the scale,
''' from 0,0 up. The choices are kept for next time.
''' </summary>
Public Class DisFormatScreen

    Private ObjKey As String = "DisFmtScr"
    ' Sheet name, long side, short side (millimetres for ISO, inches for ANSI).
    Private ReadOnly FmtSiz As New Dictionary(Of String, Double()) From {
        {"ISO A4", {297, 210}}, {"ISO A3", {420, 297}}, {"ISO A2", {594, 420}}, {"ISO A1", {841, 594}}, {"ISO A0", {1189, 841}},
        {"ANSI A", {11, 8.5}}, {"ANSI B", {17, 11}}, {"ANSI C", {22, 17}}, {"ANSI D", {34, 22}}, {"ANSI E", {44, 34}}}

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        FmtLst.Items.AddRange(FmtSiz.Keys.ToArray)
        FmtLst.SelectedItem = GenRegistry.RegGetValue("ToolPac", ObjKey, "FmtLst", "ISO A3")
        FmtLan.Checked = CBool(GenRegistry.RegGetValue("ToolPac", ObjKey, "FmtLan", True))
        FmtScl.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "FmtScl", "1")
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim SclVal As Double
        If FmtLst.SelectedItem Is Nothing OrElse Not Double.TryParse(FmtScl.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, SclVal) OrElse SclVal <= 0 Then
            MsgBox("Choose a sheet and a scale above 0!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        End If
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FmtLst", FmtLst.SelectedItem)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FmtLan", FmtLan.Checked)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FmtScl", FmtScl.Text)
        Dim SizVal As Double() = FmtSiz(FmtLst.SelectedItem)
        Dim WidVal As Double = If(FmtLan.Checked, SizVal(0), SizVal(1)) * SclVal, HgtVal As Double = If(FmtLan.Checked, SizVal(1), SizVal(0)) * SclVal
        SupExtEditor.ZoomWindow(SupExtEditor.ActEdt, Point3d.Origin, New Point3d(WidVal, HgtVal, 0), 0)
        DialogResult = DialogResult.OK
    End Sub

End Class
