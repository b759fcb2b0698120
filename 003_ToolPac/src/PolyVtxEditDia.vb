''' <summary>
''' Shows one polyline vertex as Northing, Easting and Elevation for editing; VertexEdit fills the fields, reads them
''' back after OK and writes the vertex.
''' </summary>
Public Class PolyVtxEditDia

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

End Class
