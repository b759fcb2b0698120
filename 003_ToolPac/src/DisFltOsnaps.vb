Imports Autodesk.AutoCAD.ApplicationServices.Core

''' <summary>
''' Floating object snap palette: each ticked mode is a bit of OSMODE, and the On box clears the bit (16384) that
''' turns running snaps off. The ticks are read back from OSMODE each time the palette shows.
''' </summary>
Public Class DisFltOsnaps

    Private ReadOnly OsnBit As Integer() = {1, 2, 4, 8, 16, 32, 64, 128, 256, 512, 1024, 2048, 4096, 8192}
    Private OsnRed As Boolean

    Public Sub New()
        InitializeComponent()
        OsnLst.Items.AddRange({"Endpoint", "Midpoint", "Center", "Node", "Quadrant", "Intersection", "Insertion", "Perpendicular",
                               "Tangent", "Nearest", "Geometric Center", "Apparent Intersection", "Extension", "Parallel"})
    End Sub

    Private Sub OsnRead(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        OsnRed = True
        Dim OsnMod As Integer = CInt(Application.GetSystemVariable("OSMODE"))
        For OsnIdx As Integer = 0 To OsnBit.Length - 1 : OsnLst.SetItemChecked(OsnIdx, (OsnMod And OsnBit(OsnIdx)) <> 0) : Next
        OsnOnn.Checked = (OsnMod And 16384) = 0
        OsnRed = False
    End Sub

    Private Sub OsnLst_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles OsnLst.ItemCheck
        If OsnRed Then Exit Sub
        Dim OsnMod As Integer = CInt(Application.GetSystemVariable("OSMODE"))
        OsnMod = If(e.NewValue = CheckState.Checked, OsnMod Or OsnBit(e.Index), OsnMod And Not OsnBit(e.Index))
        Application.SetSystemVariable("OSMODE", CShort(OsnMod))
    End Sub

    Private Sub OsnOnn_CheckedChanged(sender As Object, e As EventArgs) Handles OsnOnn.CheckedChanged
        If OsnRed Then Exit Sub
        Dim OsnMod As Integer = CInt(Application.GetSystemVariable("OSMODE"))
        Application.SetSystemVariable("OSMODE", CShort(If(OsnOnn.Checked, OsnMod And Not 16384, OsnMod Or 16384)))
    End Sub

End Class
