Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' Palette of the drawings opened lately, newest first, kept in the settings: each named drawing opened goes to the
''' top of the list; Open (or a double click) opens the selected drawings again, or brings them forward when open.
''' </summary>
Public Class DwgHistory
    Private Const HisMax As Integer = 50

    Public Sub New()
        InitializeComponent()
        For Each HisFil As String In GenRegistry.RegGetValue("ToolPac", "DwgHisDia", "HisLst", "").Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
            HisLst.Items.Add(HisFil)
        Next
        AddHandler Application.DocumentManager.DocumentCreated, AddressOf Document_Created
    End Sub

    Private Sub Document_Created(sender As Object, e As DocumentCollectionEventArgs)
        If Not e.Document.IsNamedDrawing Then Exit Sub
        Dim OldIdx As Integer = HisLst.FindStringExact(e.Document.Name)
        If OldIdx >= 0 Then HisLst.Items.RemoveAt(OldIdx)
        HisLst.Items.Insert(0, e.Document.Name)
        While HisLst.Items.Count > HisMax : HisLst.Items.RemoveAt(HisMax) : End While
        HisSave()
    End Sub

    Private Sub HisSave()
        GenRegistry.RegPutValue("ToolPac", "DwgHisDia", "HisLst", String.Join("|", HisLst.Items.Cast(Of String)))
    End Sub

    Private Sub HisOpn_Click(sender As Object, e As EventArgs) Handles HisOpn.Click, HisLst.DoubleClick
        For Each HisFil As String In HisLst.SelectedItems.Cast(Of String).ToList
            Dim OpnDoc As Document = Application.DocumentManager.Cast(Of Document).FirstOrDefault(Function(WrkDoc) String.Equals(WrkDoc.Name, HisFil, StringComparison.OrdinalIgnoreCase))
            If OpnDoc IsNot Nothing Then
                Application.DocumentManager.MdiActiveDocument = OpnDoc
            ElseIf File.Exists(HisFil) Then
                SupExtEditor.DwgOpen(SupExtEditor.ActEdt, HisFil, False)
            Else
                ' A drawing no longer there leaves the list.
                MsgBox("Drawing File Missing!" & vbLf & HisFil, MsgBoxStyle.Exclamation, "ToolPac Drawing History")
                HisLst.Items.Remove(HisFil)
                HisSave()
            End If
        Next
    End Sub

    Private Sub HisDel_Click(sender As Object, e As EventArgs) Handles HisDel.Click
        For Each HisFil As String In HisLst.SelectedItems.Cast(Of String).ToList
            HisLst.Items.Remove(HisFil)
        Next
        HisSave()
    End Sub

    Private Sub HisClr_Click(sender As Object, e As EventArgs) Handles HisClr.Click
        HisLst.Items.Clear()
        HisSave()
    End Sub

End Class
