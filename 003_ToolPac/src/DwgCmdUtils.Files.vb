Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Drawing files: backups (.bak beside the drawing) made and opened, the next or previous drawing
''' of a folder opened, a drawing recovered, lock files purged and drawings converted to another format.
''' </summary>
Partial Public Module DwgCmdUtils

#Region "Files"

    Private Const FilDwgFlt As String = "Drawing (*.dwg)|*.dwg"

    ''' <summary>A folder the user picks, starting at the current drawing's (empty when cancelled).</summary>
    Private Function FilFolder(ByVal DlgTit As String) As String
        Using FolDlg As New FolderBrowserDialog With {.Description = DlgTit, .SelectedPath = DwgPath(ActEdt)}
            Return If(FolDlg.ShowDialog = DialogResult.OK, FolDlg.SelectedPath, "")
        End Using
    End Function

    ''' <summary>Full names of the drawings open in the host.</summary>
    Public Function OpenDrawings() As List(Of String)
        Return Core.Application.DocumentManager.Cast(Of Document).Select(Function(d) d.Name).ToList
    End Function

    ''' <summary>
    ''' Reads the drawing into a side database (which keeps what it can read), saves it in the format
    ''' given and puts it in place of the file, the old file kept as .bak.
    ''' </summary>
    Private Sub FilRewrite(ByVal DwgFil As String, ByVal DwgVer As DwgVersion)
        Dim TmpFil As String = Path.ChangeExtension(DwgFil, ".tmp")
        Using DwgDat As Database = DwgSideDb.ReadDwg(DwgFil)
            DwgDat.SaveAs(TmpFil, DwgVer)
        End Using
        File.Replace(TmpFil, DwgFil, Path.ChangeExtension(DwgFil, ".bak"))
    End Sub

    ''' <summary>Backs up every open drawing that has a file and tells how many of the open ones.</summary>
    Public Sub BackupAll()
        Dim DrwQty As Integer = DocumentCount(ActEdt), BakQty As Integer = 0
        For Each WrkDoc As Document In Core.Application.DocumentManager
            If WrkDoc.IsNamedDrawing AndAlso File.Exists(WrkDoc.Name) Then GenSystem.BackupFile(WrkDoc.Name, True) : BakQty += 1
        Next
        EchoString(ActEdt, "DS> " & BakQty.ToString & " of " & DrwQty.ToString & " Drawing(s) Backed Up!")
    End Sub

    ''' <summary>Backs up the current drawing's file; a drawing never saved has none.</summary>
    Public Sub BackupCur()
        Dim DwgFil As String = FullName(ActEdt)
        If Titled(ActEdt) AndAlso File.Exists(DwgFil) Then
            GenSystem.BackupFile(DwgFil, True)
            EchoString(ActEdt, "DS> Backup Created: " & Path.ChangeExtension(DwgFil, ".bak"))
        Else
            EchoString(ActEdt, "DS> Drawing Not Saved, No Backup Created!")
        End If
    End Sub

    ''' <summary>Backs up every drawing in a folder the user picks.</summary>
    Public Sub BackupFol()
        Dim FolPth As String = FilFolder("Select Folder Of Drawings To Back Up")
        If FolPth = "" Then Exit Sub
        Dim DwgLst As String() = Directory.GetFiles(FolPth, "*.dwg")
        For Each DwgFil As String In DwgLst
            GenSystem.BackupFile(DwgFil, True)
        Next
        EchoString(ActEdt, "DS> " & DwgLst.Length.ToString & " Drawing(s) Backed Up In " & FolPth)
    End Sub

    ''' <summary>
    ''' The host opens no .bak file, so the backup the user picks is copied to a drawing named after it
    ''' with "-Bak" (replacing an older copy) and that one is opened.
    ''' </summary>
    Public Sub OpenBackup()
        Using OpnDlg As New OpenFileDialog With {.Filter = "Backup (*.bak)|*.bak", .Title = "Select Backup File", .InitialDirectory = DwgPath(ActEdt)}
            If OpnDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim DwgFil As String = Path.Combine(Path.GetDirectoryName(OpnDlg.FileName), Path.GetFileNameWithoutExtension(OpnDlg.FileName) & "-Bak.dwg")
            File.Copy(OpnDlg.FileName, DwgFil, True)
            SupExtEditor.DwgOpen(ActEdt, DwgFil, False)
        End Using
    End Sub

    ''' <summary>
    ''' Opens the drawing after (Stp 1) or before (Stp -1) the current one in its folder, in name order
    ''' and round from the last to the first; one already open is made current instead.
    ''' </summary>
    Public Sub OpenMove(ByVal Stp As Integer)
        Dim CurFil As String = FullName(ActEdt)
        If Not Titled(ActEdt) Then EchoString(ActEdt, "DS> Drawing Not Saved, No Folder To Browse!") : Exit Sub
        Dim DwgLst As List(Of String) = Directory.GetFiles(DwgPath(ActEdt), "*.dwg").OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).ToList
        If Stp < 0 Then DwgLst.Reverse()
        Dim NxtFil As String = DwgLst.FirstOrDefault(Function(f) StringComparer.OrdinalIgnoreCase.Compare(f, CurFil) * Stp > 0)
        If NxtFil Is Nothing Then NxtFil = DwgLst.FirstOrDefault
        If NxtFil Is Nothing OrElse String.Equals(NxtFil, CurFil, StringComparison.OrdinalIgnoreCase) Then
            EchoString(ActEdt, "DS> No Other Drawing In Folder!")
        ElseIf OpenDrawings.Contains(NxtFil, StringComparer.OrdinalIgnoreCase) Then
            Activate(ActEdt, NxtFil)
        Else
            SupExtEditor.DwgOpen(ActEdt, NxtFil, False)
        End If
    End Sub

    ''' <summary>Rewrites a drawing the user picks from what the host can read of it, then opens it.</summary>
    Public Sub Recover()
        Using OpnDlg As New OpenFileDialog With {.Filter = FilDwgFlt, .Title = "Select Drawing To Recover", .InitialDirectory = DwgPath(ActEdt)}
            If OpnDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            Try
                FilRewrite(OpnDlg.FileName, DwgVersion.Current)
            Catch ex As Exception
                EchoString(ActEdt, "DS> Unable To Recover " & OpnDlg.FileName & ": " & ex.Message)
                Exit Sub
            End Try
            SupExtEditor.DwgOpen(ActEdt, OpnDlg.FileName, False)
            EchoString(ActEdt, "DS> Drawing Recovered: " & OpnDlg.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Deletes the lock files (.dwl, .dwl2) left in a folder the user picks, but those of the drawings
    ''' open here, which are in use.
    ''' </summary>
    Public Sub PurgeLocks()
        Dim FolPth As String = FilFolder("Select Folder To Purge Lock Files")
        If FolPth = "" Then Exit Sub
        Dim OpnLst As List(Of String) = OpenDrawings()
        Dim PurQty As Integer = 0
        For Each LckFil As String In Directory.GetFiles(FolPth, "*.dwl*")
            If OpnLst.Contains(Path.ChangeExtension(LckFil, ".dwg"), StringComparer.OrdinalIgnoreCase) Then Continue For
            File.Delete(LckFil)
            PurQty += 1
        Next
        EchoString(ActEdt, "DS> " & PurQty.ToString & " Lock File(s) Purged!")
    End Sub

    ''' <summary>
    ''' Saves the drawings the user picks in the format chosen at the command line, each old file kept
    ''' as .bak. A drawing with a lock file is in use and is skipped, as is one the host cannot read.
    ''' </summary>
    Public Sub ConvertFormat()
        Using OpnDlg As New OpenFileDialog With {.Filter = FilDwgFlt, .Multiselect = True, .Title = "Select Drawings To Convert", .InitialDirectory = DwgPath(ActEdt)}
            If OpnDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim FmtLst As List(Of String) = SaveFormats(ActEdt)
            Dim FmtRes As PromptIntegerResult = ListSelect(ActEdt, FmtLst, "Select Drawing Format")
            If FmtRes.Status <> PromptStatus.OK Then Exit Sub
            Dim FmtStr As String = FmtLst(FmtRes.Value - 1), CnvQty As Integer = 0
            For Each DwgFil As String In OpnDlg.FileNames
                If File.Exists(Path.ChangeExtension(DwgFil, ".dwl")) Then
                    EchoString(ActEdt, "DS> Skipped, Drawing Lock Found: " & DwgFil)
                    Continue For
                End If
                Try
                    FilRewrite(DwgFil, SaveVersion(FmtStr))
                    CnvQty += 1
                Catch ex As Exception
                    EchoString(ActEdt, "DS> Skipped, " & ex.Message & ": " & DwgFil)
                End Try
            Next
            EchoString(ActEdt, "DS> " & CnvQty.ToString & " of " & OpnDlg.FileNames.Length.ToString & " Drawing(s) Converted To " & FmtStr & "!")
        End Using
    End Sub

#End Region

End Module
