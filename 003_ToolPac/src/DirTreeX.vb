Imports System.IO

''' <summary>
''' A folder tree: the drives at the top, each folder's subfolders read when it first opens.
''' Path is the selected folder (at first the active drawing's); setting it opens the tree down
''' to that folder and selects it. PathSelected tells that a folder was selected. TreVue shows
''' ImgDrk's icons; ImgLgt holds them drawn light, for a dark theme.
''' </summary>
Public Class DirTreeX

    Public Event PathSelected(sender As Object, e As EventArgs)
    Private DirPth As String = ""

    Public Sub New()
        InitializeComponent()
        For Each ImgSet In {(Lst:=ImgDrk, Ink:=Color.DimGray), (Lst:=ImgLgt, Ink:=Color.Gainsboro)}
            ImgSet.Lst.Images.Add(IconDraw(ImgSet.Ink, True))
            ImgSet.Lst.Images.Add(IconDraw(ImgSet.Ink, False))
        Next
        For Each DrvNam As String In Directory.GetLogicalDrives
            TreVue.Nodes.Add(NodeNew(DrvNam, DrvNam, 0))
        Next
        Path = SupExtEditor.DwgPath(SupExtEditor.ActEdt)
    End Sub

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property Path As String
        Get
            Return DirPth
        End Get
        Set(value As String)
            If Not Directory.Exists(value) Then Exit Property
            ' The drive whose folder starts the path longest, then one subfolder per name.
            Dim SepChr As Char() = {IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar}
            Dim DirNam As String = IO.Path.GetFullPath(value).TrimEnd(SepChr) & IO.Path.DirectorySeparatorChar
            Dim DrvDir = Function(n As TreeNode) CStr(n.Tag).TrimEnd(SepChr) & IO.Path.DirectorySeparatorChar
            Dim WrkNod As TreeNode = TreVue.Nodes.Cast(Of TreeNode).Where(Function(n) DirNam.StartsWith(DrvDir(n), StringComparison.OrdinalIgnoreCase)).
                                     OrderByDescending(Function(n) DrvDir(n).Length).FirstOrDefault
            If WrkNod Is Nothing Then Exit Property
            For Each SubNam As String In DirNam.Substring(DrvDir(WrkNod).Length).Split(SepChr, StringSplitOptions.RemoveEmptyEntries)
                NodeFill(WrkNod)
                Dim SubNod As TreeNode = WrkNod.Nodes.Cast(Of TreeNode).FirstOrDefault(Function(n) String.Equals(n.Text, SubNam, StringComparison.OrdinalIgnoreCase))
                If SubNod Is Nothing Then Exit For
                WrkNod = SubNod
            Next
            WrkNod.EnsureVisible()
            TreVue.SelectedNode = WrkNod
            DirPth = CStr(WrkNod.Tag)
        End Set
    End Property

    ''' <summary>A folder node with one empty child, which stands for its subfolders until it opens.</summary>
    Private Function NodeNew(ByVal NodTxt As String, ByVal NodPth As String, ByVal ImgIdx As Integer) As TreeNode
        Dim NewNod As New TreeNode(NodTxt, ImgIdx, ImgIdx) With {.Tag = NodPth}
        NewNod.Nodes.Add("")
        Return NewNod
    End Function

    ''' <summary>Puts the folder's subfolders in place of the empty child, once; a folder that cannot be read shows none.</summary>
    Private Sub NodeFill(ByVal WrkNod As TreeNode)
        If WrkNod.Nodes.Count <> 1 OrElse WrkNod.Nodes(0).Tag IsNot Nothing Then Exit Sub
        WrkNod.Nodes.Clear()
        Try
            For Each SubDir As String In Directory.GetDirectories(CStr(WrkNod.Tag)).OrderBy(Function(d) d, StringComparer.OrdinalIgnoreCase)
                WrkNod.Nodes.Add(NodeNew(IO.Path.GetFileName(SubDir), SubDir, 1))
            Next
        Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is IOException
        End Try
    End Sub

    ''' <summary>A 16 pixel drive (a box with a light) or folder (a tab on a body) drawn in the ink colour.</summary>
    Private Function IconDraw(ByVal InkCol As Color, ByVal IsDrv As Boolean) As Bitmap
        Dim IcoBmp As New Bitmap(16, 16)
        Using IcoGrf As Graphics = Graphics.FromImage(IcoBmp), InkPen As New Pen(InkCol)
            If IsDrv Then
                IcoGrf.DrawRectangle(InkPen, 1, 5, 13, 6)
                IcoGrf.FillRectangle(Brushes.LimeGreen, 11, 8, 2, 2)
            Else
                IcoGrf.DrawPolygon(InkPen, {New Point(1, 3), New Point(6, 3), New Point(7, 5), New Point(14, 5), New Point(14, 13), New Point(1, 13)})
            End If
        End Using
        Return IcoBmp
    End Function

    Private Sub TreVue_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles TreVue.BeforeExpand
        NodeFill(e.Node)
    End Sub

    Private Sub TreVue_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreVue.AfterSelect
        DirPth = CStr(e.Node.Tag)
        RaiseEvent PathSelected(Me, EventArgs.Empty)
    End Sub

End Class
