''' <summary>The .NET runtime and the assemblies loaded in the host's application domain, by name.</summary>
Public Class InqDotNet

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        RunLbl.Text = "Runtime " & Environment.Version.ToString & "  (" & If(Environment.Is64BitProcess, "64", "32") & "bit)"
        AsmGrd.Columns.Add("AsmNam", "Assembly")
        AsmGrd.Columns.Add("AsmVer", "Version")
        AsmGrd.Columns.Add("AsmLoc", "Location")
        For Each Asm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies.OrderBy(Function(WrkAsm) WrkAsm.GetName.Name, StringComparer.OrdinalIgnoreCase)
            ' A dynamic assembly has no file.
            AsmGrd.Rows.Add(Asm.GetName.Name, Asm.GetName.Version.ToString, If(Asm.IsDynamic, "(dynamic)", Asm.Location))
        Next
    End Sub

End Class
