Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Imports the model space objects of another drawing that pass the filter: their layer and their type must be
''' ticked in the lists, which the source drawing fills.
''' </summary>
Public Class DwgImpFilter
    Private ObjKey As String = "DwgImpFlt"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        SrcFil.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "SrcFil", "")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "SrcFil", SrcFil.Text)
    End Sub

    Private Sub SrcBrw_Click(sender As Object, e As EventArgs) Handles SrcBrw.Click
        DwgSideDb.BrowseDwg(SrcFil)
    End Sub

    ''' <summary>A named drawing fills the lists with its layers and the types of its objects, all ticked.</summary>
    Private Sub SrcFil_TextChanged(sender As Object, e As EventArgs) Handles SrcFil.TextChanged
        LayLst.Items.Clear()
        TypLst.Items.Clear()
        ResMsg.Text = ""
        If Not File.Exists(SrcFil.Text) Then Exit Sub
        Using SrcDat As Database = DwgSideDb.ReadDwg(SrcFil.Text)
            For Each LayNam As String In DwgSideDb.TableNames(SrcDat, SrcDat.LayerTableId)
                LayLst.Items.Add(LayNam, True)
            Next
            ' Only the type names are kept from the scan, sorted.
            Dim TypNam As New SortedSet(Of String)
            DwgSideDb.ModelIds(SrcDat, Function(WrkEnt) TypNam.Add(WrkEnt.GetType.Name))
            For Each EntTyp As String In TypNam
                TypLst.Items.Add(EntTyp, True)
            Next
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not File.Exists(SrcFil.Text) Then MsgBox("Drawing File Missing!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Dim LayChk As List(Of String) = LayLst.CheckedItems.Cast(Of String).ToList
        Dim TypChk As List(Of String) = TypLst.CheckedItems.Cast(Of String).ToList
        Using SrcDat As Database = DwgSideDb.ReadDwg(SrcFil.Text)
            Dim EntIds As ObjectIdCollection = DwgSideDb.ModelIds(SrcDat, Function(WrkEnt) LayChk.Contains(WrkEnt.Layer, StringComparer.OrdinalIgnoreCase) AndAlso TypChk.Contains(WrkEnt.GetType.Name))
            ResMsg.Text = DwgSideDb.CopyEnts(EntIds, SupExtDatabase.ActDbs) & " Object(s) Imported"
        End Using
    End Sub

End Class
