Imports Microsoft.Win32
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO.Compression

''' <summary>
''' Form that keeps an installed product up to date. Load reads the license and derives the update
''' source. Shown downloads the index file "update.dat", turns it into FileRecord entries and lists
''' them in WrkGrd. StartStop runs ProcessUpdate over the checked rows. GetZip packs every indexed
''' file into one archive, which can be extracted to a folder and used as a local source.
''' </summary>
Public Class update
    ''' <summary>
    ''' Install folder with a trailing backslash. Target paths built from the index are resolved
    ''' against it. It is set in Load before GetLicString searches it for a .lic file.
    ''' </summary>
    Private AppFol As String = ""
    ''' <summary>
    ''' Update source: a URL ending in "/", or a folder path ending in "\". Index entry names are
    ''' appended to it directly. It is empty when no license string is available.
    ''' </summary>
    Private SrcFol As String = ""
    ''' <summary>
    ''' Decrypted license text. Its first two characters select the product and the next four the
    ''' version (see GetAppParms). When it is empty, Shown ends the application.
    ''' </summary>
    Private LicStr As String = ""

    ''' <summary>
    ''' True while ProcessUpdate's loop runs. A second click on StartStop clears it, and the loop
    ''' checks it before each row.
    ''' </summary>
    Private PrcAct As Boolean = False
    ''' <summary>
    ''' IsDone and DwnErr are written by DownloadCompleteCallback and read by Download's wait loop.
    ''' Because there is one flag, only one asynchronous download can be in flight at a time.
    ''' </summary>
    Private IsDone As Boolean = False
    Private DwnErr As Exception = Nothing

    ''' <summary>
    ''' Shared client for asynchronous web downloads. Its handlers are attached in Load and detached
    ''' in FormClosing.
    ''' </summary>
    Private WithEvents WebCli As New WebClient

    ''' <summary>
    ''' Grid display paths of DLL rows that the user unchecked. They are saved to the registry as
    ''' SkpCnt plus Skp000, Skp001 and so on, and Shown unchecks matching rows on every rebuild.
    ''' </summary>
    Private SkpLst As New List(Of String)

    ''' <summary>
    ''' One parsed index line. SrcKey is the raw entry name, with parenthesised folder names and a
    ''' possible ".gz". SrcNam is the bare file name, and TarPth and TarFil are the local folder and
    ''' file.
    ''' </summary>
    Private Structure FileRecord
       Public SrcKey As String
       Public SrcNam As String
       Public SrcDat As Date
       Public SrcSiz As Integer
       Public TarPth As String
       Public TarFil As String
    End Structure

    ''' <summary>
    ''' Column positions within a comma-separated index line: name, date, time, size. SelAll and
    ''' SelNon also use FilNam as the grid column index 0, the checkbox column.
    ''' </summary>
    Private Const FilNam As Integer = 0
    Private Const FilDat As Integer = 1
    Private Const FilTim As Integer = 2
    Private Const FilSiz As Integer = 3

    ''' <summary>
    ''' AppKey and ObjKey are joined under RegBas to form the registry key that holds form position,
    ''' source and skip list.
    ''' </summary>
    Private AppKey As String = "WebUpdApp"
    Private ObjKey As String = "Settings"

    ''' <summary>
    ''' While True, WrkGrd_CellValueChanged ignores checkbox changes. This lets code set check
    ''' values without touching SkpLst.
    ''' </summary>
    Private IsInit As Boolean = True

    ''' <summary>
    ''' Parsed index records. Each grid row's Tag holds its position in this list, so row order and
    ''' list order can differ safely.
    ''' </summary>
    Private FilLst As New List(Of FileRecord)

    ''' <summary>
    ''' Full hive path in the string form that My.Computer.Registry.GetValue and SetValue expect.
    ''' </summary>
    Const RegBas As String = "HKEY_CURRENT_USER\Software\AlreMex\"

    Private Sub DownloadProgressCallback(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)
        CurBar.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' DwnErr is stored before IsDone is set, so Download's loop reads the error of the download
    ''' that just finished.
    ''' </summary>
    Private Sub DownloadCompleteCallback(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        CurBar.Value = 100
        DoEvents()
        DwnErr = e.Error
        IsDone = True
    End Sub

    ''' <summary>
    ''' Builds an offline archive. The index and every file it lists are fetched into a fresh temp
    ''' folder, that folder is zipped to the chosen file, and the temp folder is then removed.
    ''' </summary>
    Private Sub GetZip_Click(sender As Object, e As EventArgs) Handles GetZip.Click
        Dim ColVal As List(Of String)
        Dim SrcFil As String
        Dim TarFil As String

        GetAppParms()
        If SrcFol.Length > 0 Then

            Using ZipDlg As New SaveFileDialog
                ZipDlg.Filter = "Compressed Zip Files (*.zip)|*.zip"
                ZipDlg.Title = "Designate Zip File"
                If (ZipDlg.ShowDialog() = DialogResult.OK) Then

                    Dim ArcFil As String = ZipDlg.FileName
                    ' A GUID folder name keeps parallel or earlier runs from mixing their files.
                    Dim ArcBas As String = Path.Combine(Path.GetTempPath(), System.Guid.NewGuid().ToString())
                    Dim ArcPth As String = ArcBas & "\"

                    Directory.CreateDirectory(ArcBas)

                    ' The index itself goes into the archive so that an extracted copy can serve
                    ' as a local source.
                    SrcFil = SrcFol & "update.dat"
                    TarFil = ArcPth & "update.dat"

                    If Download(SrcFil, TarFil, 0, Nothing) Then
                        Dim PrcCnt As Integer = 1
                        Dim InStr As String = IO.File.ReadAllText(TarFil)
                        ' Line feeds are removed, the last character (the final carriage return)
                        ' is dropped, and the text is split on carriage returns. For example,
                        ' "a,1\r\nb,2\r\n" becomes "a,1\rb,2", which gives two entries.
                        Dim ProStr As String = InStr.Replace(Chr(10), "")
                        Dim PrcStr As String = ProStr
                        PrcStr = PrcStr.Substring(0, (PrcStr.Length - 1))
                        Dim FilLst As New List(Of String)(PrcStr.Split(Chr(13)))
                        For Each CurStr In FilLst
                            ColVal = New List(Of String)(CurStr.Split(","))
                            SrcFil = SrcFol & ColVal(FilNam)
                            ' Each file is saved under its raw index name, parentheses included,
                            ' so the tree becomes one flat folder. That matches ProcessUpdate's
                            ' SrcFol & SrcKey lookup on a local source.
                            TarFil = ArcPth & ColVal(FilNam)
                            ActFil.Text = (ColVal(FilNam)).ToUpper
                            Download(SrcFil, TarFil, 0, Nothing)
                            ' Overall progress as a percentage of entries done. For example, entry
                            ' 3 of 12 gives 3/12*100 = 25.
                            OvrBar.Value = ((PrcCnt / FilLst.Count) * 100)
                            PrcCnt += 1
                            DoEvents()
                        Next
                    End If

                    ' ZipFile.CreateFromDirectory throws if the destination already exists, so any
                    ' existing file is deleted first. File.Delete does not fail when the file is
                    ' missing.
                    File.Delete(ArcFil)
                    ' includeBaseDirectory is False, so the files sit at the archive root rather
                    ' than under the GUID folder name.
                    ZipFile.CreateFromDirectory(ArcBas, ArcFil, CompressionLevel.Optimal, False)
                    Directory.Delete(ArcBas, True)
                    CurBar.Value = 0
                    OvrBar.Value = 0
                    ActFil.Text = ""

                End If
            End Using

        Else
            MsgBox("Error Unable To Determine Product", 48, Me.Text)
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick a local source folder. A trailing backslash is appended so that index
    ''' names can be concatenated onto it, and Shown is rerun to rebuild the grid from that folder.
    ''' </summary>
    Private Sub LocSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocSel.Click

        Using TarDlg As New FolderBrowserDialog
            TarDlg.Description = "Select Folder"
            TarDlg.ShowNewFolderButton = False
            ' The dialog is preset only when the text looks like a path. The default web server
            ' name contains no backslash.
            If SrcLoc.Text.Length > 0 Then
                If SrcLoc.Text.Contains("\") Then
                    TarDlg.SelectedPath = SrcLoc.Text
                End If
            End If
            Dim TarDlgRes As DialogResult = TarDlg.ShowDialog()
            If TarDlgRes = Windows.Forms.DialogResult.OK Then
                SrcLoc.Text = TarDlg.SelectedPath & "\"
                SrcFol = SrcLoc.Text
                MainForm_Shown(Nothing, Nothing)
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Saves window geometry, source and skip list. Load reads back the same value names.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        RegPutValue(AppKey, ObjKey, "FrmTop", Me.Top)
        RegPutValue(AppKey, ObjKey, "FrmLft", Me.Left)
        RegPutValue(AppKey, ObjKey, "FrmWid", Me.Width)
        RegPutValue(AppKey, ObjKey, "FrmHgt", Me.Height)

        RegPutValue(AppKey, ObjKey, "UpdLoc", SrcLoc.Text)

        ' The count is written first, then one value per entry. For example, entry 7 is saved as
        ' "Skp007".
        RegPutValue(AppKey, ObjKey, "SkpCnt", SkpLst.Count)
        For I As Integer = 0 To (SkpLst.Count - 1)
            Dim SkpKey As String = "Skp" & Format(I, "000")
            Dim SkpVal As String = SkpLst(I)
            RegPutValue(AppKey, ObjKey, SkpKey, SkpVal)
        Next

        RemoveHandler WebCli.DownloadProgressChanged, AddressOf DownloadProgressCallback
        RemoveHandler WebCli.DownloadFileCompleted, AddressOf DownloadCompleteCallback

    End Sub

    ''' <summary>
    ''' Order matters here: AppFol must be set before GetLicString searches it, and LicStr must
    ''' exist before GetAppParms derives SrcFol.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Top = RegGetValue(AppKey, ObjKey, "FrmTop", Me.Top)
        Me.Left = RegGetValue(AppKey, ObjKey, "FrmLft", Me.Left)
        Me.Width = RegGetValue(AppKey, ObjKey, "FrmWid", Me.Width)
        Me.Height = RegGetValue(AppKey, ObjKey, "FrmHgt", Me.Height)

        ' The default text is the literal that GetAppParms and WebSel compare against to choose
        ' the web source.
        SrcLoc.Text = RegGetValue(AppKey, ObjKey, "UpdLoc", "server.alremex.com")

        Dim SkpCnt As Integer = RegGetValue(AppKey, ObjKey, "SkpCnt", 0)
        For I As Integer = 0 To (SkpCnt - 1)
            Dim SkpKey As String = "Skp" & Format(I, "000")
            Dim SkpVal As String = RegGetValue(AppKey, ObjKey, SkpKey, "")
            SkpLst.Add(SkpVal)
        Next

        AppFol = My.Application.Info.DirectoryPath & "\"

        ' When a debugger is attached, the hard-coded development folder replaces the install
        ' folder.
        If Debugger.IsAttached Then
            AppFol = "E:\TP21DEV\"
        End If

        AddHandler WebCli.DownloadProgressChanged, AddressOf DownloadProgressCallback
        AddHandler WebCli.DownloadFileCompleted, AddressOf DownloadCompleteCallback

        GetLicString()
        GetAppParms()
        Me.TopLevel = True

        StartStop.Focus()

        ' The restored bounds are kept only if some screen's working area fully contains them.
        ' Otherwise the form is centred, so it cannot reopen off-screen.
        Dim GotTop As Boolean = False
        For Each xScr In Screen.AllScreens
            Dim xRec As New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height)
            If xScr.WorkingArea.Contains(xRec) Then
                GotTop = True
                Exit For
            End If
        Next
        If Not GotTop Then
            Me.CenterToParent()
        End If

    End Sub

    Private Sub MainForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        StaLab.Width = Me.Width - 6

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from a fresh index. LocSel and WebSel also call this directly, with
    ''' Nothing arguments, after the source changes.
    ''' </summary>
    Private Sub MainForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Dim SrcPth As String
        Dim TarExt As String
        Dim ProAct As Boolean
        Dim TarDat As Date
        Dim ProMin As Integer
        Dim ProRes As String
        Dim ProVer As String
        Dim PrcInd As Integer
        Dim CADKey As RegistryKey
        Dim CDGKey As RegistryKey
        Dim CADOK As Boolean
        Dim CDGOK As Boolean
        Dim ICAOK As Boolean
        Dim VSKeys As RegistryKey
        Dim CurKey As RegistryKey

        If LicStr.Length > 0 Then

            ' IsInit stays True while rows and skip notes are written, so the grid's value-change
            ' handler ignores these programmatic edits.
            IsInit = True
            DoEvents()

            GetFileIndex()
            If FilLst.Count > 0 Then

                WrkGrd.Rows.Clear()

                ' Presence of these current-user registry keys decides whether engine-specific
                ' packages can be offered.
                CADKey = Registry.CurrentUser.OpenSubKey("Software\Autodesk\AutoCAD")
                CADOK = (CADKey IsNot Nothing)

                CDGKey = Registry.CurrentUser.OpenSubKey("Software\Bricsys\BricsCAD")
                CDGOK = (CDGKey IsNot Nothing)

                ICAOK = False

                ' A third engine is detected by scanning every second-level key under Software for
                ' a name containing "INTELLICAD", case-insensitively.
                VSKeys = Registry.CurrentUser.OpenSubKey("Software")
                For Each VSTmp In VSKeys.GetSubKeyNames
                    CurKey = Registry.CurrentUser.OpenSubKey("Software\" & VSTmp)
                    For Each VSItm In CurKey.GetSubKeyNames
                        If VSItm.ToUpper.Contains("INTELLICAD") Then
                            ICAOK = True
                            Exit For
                        End If
                        If ICAOK Then
                            Exit For
                        End If
                    Next
                Next

                For PrcInd = 0 To (FilLst.Count - 1)

                    ProRes = ""
                    ProAct = True
                    Dim CurFil As FileRecord = FilLst(PrcInd)

                    ' Only ".gz" entries are checked against engines, using their base name. A
                    ' name ending in "A" or containing "AC" needs the first key, "B" or "BC" the
                    ' second, and "I" or "IC" the scan result. Only the first matching
                    ' missing-engine rule sets the reason.
                    If Path.GetExtension(CurFil.SrcKey).ToLower = ".gz" Then
                        ProVer = Path.GetFileNameWithoutExtension(CurFil.SrcNam)
                        If (Not CADOK) AndAlso (ProVer.ToUpper.EndsWith("A")) Then
                            ProRes = "CAD Engine Not Found"
                            ProAct = False
                        ElseIf (Not CADOK) AndAlso (ProVer.Contains("AC")) Then
                            ProRes = "CAD Engine Not Found"
                            ProAct = False
                        ElseIf (Not CDGOK) AndAlso (ProVer.ToUpper.EndsWith("B")) Then
                            ProRes = "CAD Engine Not Found"
                            ProAct = False
                        ElseIf (Not CDGOK) AndAlso (ProVer.Contains("BC")) Then
                            ProRes = "CAD Engine Not Found"
                            ProAct = False
                        ElseIf (Not ICAOK) AndAlso (ProVer.ToUpper.EndsWith("I")) Then
                            ProRes = "CAD Engine Not Found"
                            ProAct = False
                        ElseIf (Not ICAOK) AndAlso (ProVer.Contains("IC")) Then
                            ProRes = "CAD Engine Not Found"
                            ProAct = False
                        End If
                        If Not ProVer.StartsWith("C3DTools") Then
                            TarExt = ProVer.Substring(ProVer.Length - 3)
                        End If
                    End If

                    ' DateDiff("s") gives the seconds by which the source is newer than the local
                    ' file. For example, local 10:00:00 and source 10:00:04 give 4, so the file is
                    ' up to date. A source at 10:00:30 gives 30, so the row stays checked. A newer
                    ' local file gives a negative value, which also counts as up to date.
                    If ProAct Then
                        If File.Exists(CurFil.TarFil) Then
                            TarDat = FileDateTime(CurFil.TarFil)
                            ProMin = DateDiff("s", TarDat, CurFil.SrcDat)
                            If (ProMin <= 5) Then
                                ProRes = "Already Up To Date"
                                ProAct = False
                            Else
                                ProAct = True
                            End If
                        End If
                    End If

                    ' Display path used in column 1 and as the skip-list key. For example,
                    ' "(Support)(Lisp)x.lsp.gz" becomes "Support\Lisp\x.lsp".
                    SrcPth = CurFil.SrcKey.Replace("(", "").Replace(")", "\").Replace(".gz", "")
                    Dim xRow As Integer = WrkGrd.Rows.Add(ProAct, SrcPth, ProRes)
                    ' The Tag keeps the FilLst position so ProcessUpdate can find the record for a
                    ' row.
                    WrkGrd.Rows(xRow).Tag = PrcInd

                Next

                ' Clearing the current cell leaves no row selected after the rebuild.
                WrkGrd.CurrentCell = Nothing

            Else
                MsgBox("No Source Files Found", 48, Me.Text)
            End If

            ' Skip entries are applied after the normal checks, so they override "needs update"
            ' for any row whose display path was saved.
            For I As Integer = 0 To (WrkGrd.RowCount - 1)
                If SkpLst.Contains(WrkGrd(1, I).Value) Then
                    WrkGrd(0, I).Value = False
                    WrkGrd(2, I).Value = "File Will Be Skipped"
                End If
            Next

            IsInit = False

        Else
            ' Without a license the form is hidden and End terminates the application immediately.
            Me.Opacity = 0
            End
        End If
    End Sub

    ''' <summary>
    ''' Checks every editable row. With IsInit False, each change also reaches
    ''' WrkGrd_CellValueChanged, which removes re-checked DLLs from the skip list.
    ''' </summary>
    Private Sub SelAll_Click(sender As Object, e As EventArgs) Handles SelAll.Click

        For I As Integer = 0 To (WrkGrd.RowCount - 1)
            If Not WrkGrd.Rows(I).ReadOnly Then
                WrkGrd(FilNam, I).Value = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Unchecks every editable row. DLL rows are thereby added to the skip list through
    ''' WrkGrd_CellValueChanged.
    ''' </summary>
    Private Sub SelNon_Click(sender As Object, e As EventArgs) Handles SelNon.Click

        For I As Integer = 0 To (WrkGrd.RowCount - 1)
            If Not WrkGrd.Rows(I).ReadOnly Then
                WrkGrd(FilNam, I).Value = False
            End If
        Next

    End Sub

    Private Sub SrcHlp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SrcHlp.Click
        Dim HlpMsg As String = ""

        HlpMsg += "You can specify the AlreMex server to update this" & vbNewLine
        HlpMsg += "machine directly from the web.  In the event you" & vbNewLine
        HlpMsg += "are managing a group (which may not have" & vbNewLine
        HlpMsg += "internet access), you may wish to download a ZIP" & vbNewLine
        HlpMsg += "file to extract to a shared folder for others to" & vbNewLine
        HlpMsg += "access with the local folder option." & vbNewLine
        HlpMsg += vbNewLine
        HlpMsg += "When you have specified a valid update source, the" & vbNewLine
        HlpMsg += "file list will be populated.  Files that need to be" & vbNewLine
        HlpMsg += "updated will have a check on the left.  If one or more" & vbNewLine
        HlpMsg += "files have a check then you should click the Start" & vbNewLine
        HlpMsg += "button to begin updating the application." & vbNewLine
        HlpMsg += vbNewLine
        HlpMsg += "If an item is not checked, the rightmost field will" & vbNewLine
        HlpMsg += "give an explanation why it doesn't need processing." & vbNewLine
        HlpMsg += vbNewLine
        HlpMsg += "While it is processing, you can click the same" & vbNewLine
        HlpMsg += "button to end the update process." & vbNewLine

        MsgBox(HlpMsg, 0, "Source Selection")

    End Sub

    ''' <summary>
    ''' Toggles between starting and stopping. ProcessUpdate runs on the UI thread but pumps
    ''' messages, so the Stop click is handled during its loop and clears PrcAct.
    ''' </summary>
    Private Sub StartStop_Click(sender As Object, e As EventArgs) Handles StartStop.Click

        If Not PrcAct Then
            ' Refuses to start while any listed CAD process runs, because the update replaces
            ' files those processes may hold open.
            If Not CADIsRunning() Then
                WebSel.Enabled = False
                GetZip.Enabled = False
                LocSel.Enabled = False
                ActLab.Enabled = True
                ActFil.Enabled = True
                CurLab.Enabled = True
                CurBar.Enabled = True
                OvrLab.Enabled = True
                OvrBar.Enabled = True
                SelAll.Enabled = False
                SelNon.Enabled = False
                WrkGrd.ReadOnly = True
                StartStop.Text = "Stop"
                PrcAct = True
                ProcessUpdate()
            Else
                MsgBox("CAD application appears to be running!" & vbNewLine & vbNewLine & _
                       "Please close all sessions before" & vbNewLine & _
                       "processing the updates.", 48, Me.Text)
            End If
        Else
            PrcAct = False
            StartStop.Text = "Start"
        End If

    End Sub

    ''' <summary>
    ''' Opens the status label's link through the shell's default handler.
    ''' </summary>
    Private Sub StaLab_Click(sender As Object, e As EventArgs) Handles StaLab.Click
        System.Diagnostics.Process.Start("http://alremex.com/forums")
    End Sub

    ''' <summary>
    ''' Resets the source to the web default, re-derives SrcFol and rebuilds the grid.
    ''' </summary>
    Private Sub WebSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WebSel.Click
        SrcLoc.Text = "server.alremex.com"
        GetAppParms()
        MainForm_Shown(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Commits the edit as soon as a cell's editing ends, so the value is stored before later
    ''' handlers read it.
    ''' </summary>
    Private Sub WrkGrd_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles WrkGrd.CellEndEdit
        WrkGrd.EndEdit()
    End Sub

    ''' <summary>
    ''' Only DLL rows feed the skip list. Unchecking adds the display path and a note, and
    ''' re-checking removes both. Changes made while IsInit is True are ignored.
    ''' </summary>
    Private Sub WrkGrd_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles WrkGrd.CellValueChanged
        Dim SysFil As String
        If Not IsInit Then
            If e.ColumnIndex = 0 Then
                SysFil = WrkGrd(1, e.RowIndex).Value.ToString
                If Path.GetExtension(SysFil).ToLower = ".dll" Then
                    If WrkGrd(e.ColumnIndex, e.RowIndex).Value = False Then
                        If Not SkpLst.Contains(SysFil) Then
                            SkpLst.Add(SysFil)
                            WrkGrd(2, e.RowIndex).Value = "File Will Be Skipped"
                        End If
                    Else
                        If SkpLst.Contains(SysFil) Then
                            SkpLst.Remove(SysFil)
                            WrkGrd(2, e.RowIndex).Value = ""
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A checkbox click would otherwise stay uncommitted until the cell loses focus. Committing at
    ''' once makes CellValueChanged fire on the click itself.
    ''' </summary>
    Private Sub WrkGrd_CurrentCellDirtyStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WrkGrd.CurrentCellDirtyStateChanged
        If WrkGrd.IsCurrentCellDirty Then
            If WrkGrd.Columns(WrkGrd.CurrentCell.ColumnIndex).CellType.Equals(GetType(DataGridViewCheckBoxCell)) Then
                WrkGrd.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks for running processes by these three executable names. Any match returns True.
    ''' </summary>
    Private Function CADIsRunning() As Boolean
        Dim RetVal As Boolean = False
        If System.Diagnostics.Process.GetProcessesByName("ACAD").Length > 0 Then
            RetVal = True
        ElseIf System.Diagnostics.Process.GetProcessesByName("BRICSCAD").Length > 0 Then
            RetVal = True
        ElseIf System.Diagnostics.Process.GetProcessesByName("ICAD").Length > 0 Then
            RetVal = True
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Pumps the message queue so progress bars repaint and clicks are handled during long loops.
    ''' </summary>
    Private Sub DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Fetches one file through a temp copy named after the target. A source with "/" is downloaded
    ''' and one with "\" is copied. The size is then checked, the file is decompressed or moved into
    ''' place, and its time is stamped. It returns False for a source with neither separator, a
    ''' missing local file, a failed download or a size mismatch.
    ''' </summary>
    Private Function Download(SrcFil As String, TarFil As String, NewSiz As Integer, DatTim As Date) As Boolean
        Dim RetVal As Boolean = False

        ' The temp copy shares the target's file name. Any stale copy is removed first.
        Dim TmpFil As String = Path.GetTempPath & Path.GetFileName(TarFil)
        File.Delete(TmpFil)

        If SrcFil.Contains("/") Then
            Try
                IsDone = False
                Dim CurUri As New Uri(SrcFil)
                ' Starts an asynchronous download, then spins on DoEvents until the completion
                ' callback sets IsDone. The progress callback can update CurBar while it waits.
                WebCli.DownloadFileAsync(CurUri, TmpFil)
                Do While Not IsDone
                    DoEvents()
                Loop
                RetVal = (DwnErr Is Nothing)
            Catch tmpEx As Exception
                Dim ExpVal As Exception = tmpEx
                Dim wpNow As New WebProxy
                wpNow.UseDefaultCredentials = True

                Dim webC As New WebClient
                webC.Proxy = wpNow
                webC.DownloadFile(SrcFil, TmpFil)

                RetVal = True
            End Try
        ElseIf SrcFil.Contains("\") Then
            If File.Exists(SrcFil) Then
                CurBar.Value = 0
                DoEvents()
                File.Copy(SrcFil, TmpFil, True)
                CurBar.Value = 100
                DoEvents()
                RetVal = True
            End If
        End If

        ' NewSiz 0 skips the check. The size compared is that of the downloaded file, so for ".gz"
        ' entries the index must hold the compressed size.
        If RetVal AndAlso (NewSiz > 0) Then
            If FileLen(TmpFil) <> NewSiz Then
                RetVal = False
            End If
        End If

        If RetVal Then
            ' ".gz" sources are decompressed into the target and the temp copy is deleted. Other
            ' files are moved over the target.
            If Path.GetExtension(SrcFil).ToLower = ".gz" Then
                File.Delete(TarFil)
                UncompressFile(TmpFil, TarFil)
                File.Delete(TmpFil)
            ElseIf TmpFil.ToUpper <> TarFil.ToUpper Then
                File.Delete(TarFil)
                File.Move(TmpFil, TarFil)
            End If
            ' A Nothing date is year 1, so the stamp is skipped. Otherwise the target gets the
            ' index time, which lets Shown's 5-second comparison treat the file as current next
            ' time.
            If DatTim.Year > 2000 Then
                Directory.SetLastWriteTime(TarFil, DatTim)
            End If

        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Derives SrcFol. For the web default it builds a product folder from the license's first two
    ''' characters, plus a version folder. For example, characters 2 to 5 "0021" convert to 21 and
    ''' give "/v21.0/". Any other text is used as a folder path unchanged.
    ''' </summary>
    Private Sub GetAppParms()
        Dim UpdStr As String
        Dim AppStr As String
        Dim VerNum As Single
        SrcFol = ""
        If LicStr.Length > 0 Then
            If SrcLoc.Text = "server.alremex.com" Then
                UpdStr = "https://www.alremex.com/patches/"
                AppStr = LicStr.Substring(0, 2)
                If AppStr = "CT" Then
                    UpdStr = UpdStr & "c3dtools"
                ElseIf AppStr = "MW" Then
                    UpdStr = UpdStr & "mapworks"
                ElseIf AppStr = "TP" Then
                    UpdStr = UpdStr & "toolpac"
                End If
                ' Implicit string-to-Single conversion follows the current culture and throws on
                ' non-numeric text.
                VerNum = LicStr.Substring(2, 4)
                UpdStr = UpdStr & "/v" & VerNum.ToString("0.0") & "/"
                SrcFol = UpdStr
            Else
                SrcFol = SrcLoc.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Downloads the index to the temp folder, deletes it after reading, and rebuilds FilLst. Lines
    ''' with fewer than four columns, such as blank lines, are skipped.
    ''' </summary>
    Private Sub GetFileIndex()
        Dim ColVal As List(Of String)
        Dim CurRec As FileRecord
        Dim SrcPth As String
        Dim TarFil As String = Path.GetTempPath & "update.dat"

        FilLst.Clear()
        If Download(SrcFol & "update.dat", TarFil, 0, Nothing) AndAlso File.Exists(TarFil) Then
            Dim PrcStr As String = IO.File.ReadAllText(TarFil).Replace(Chr(10), "")
            File.Delete(TarFil)
            For Each CurStr In PrcStr.Split(Chr(13))
                ColVal = New List(Of String)(CurStr.Split(","))
                If ColVal.Count > FilSiz Then
                    CurRec.SrcKey = ColVal(FilNam)
                    ' Example: SrcKey "(Support)(Lisp)tool.lsp.gz" gives SrcNam "tool.lsp" and
                    ' display path "Support\Lisp\tool.lsp". TarPth is then AppFol &
                    ' "Support\Lisp\", and TarFil is TarPth & "tool.lsp".
                    CurRec.SrcNam = CurRec.SrcKey.Substring(CurRec.SrcKey.LastIndexOf(")") + 1).Replace(".gz", "")
                    ' CDate and CInt parse using the current culture and throw on malformed date
                    ' or size columns.
                    CurRec.SrcDat = CDate(ColVal(FilDat) & " " & ColVal(FilTim))
                    CurRec.SrcSiz = CInt(ColVal(FilSiz))
                    SrcPth = CurRec.SrcKey.Replace("(", "").Replace(")", "\").Replace(".gz", "")
                    CurRec.TarPth = AppFol & SrcPth.Substring(0, SrcPth.Length - CurRec.SrcNam.Length)
                    CurRec.TarFil = CurRec.TarPth & CurRec.SrcNam
                    FilLst.Add(CurRec)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads the license from the single ".lic" file in AppFol. Zero or several files, or a decoded
    ''' length other than 24, fall through to a prompt. A 24-character entry is decrypted and
    ''' written back as a new ".lic" file.
    ''' </summary>
    Private Sub GetLicString()
        Dim GotStr As Boolean = False

        Dim LicLst As String() = IO.Directory.GetFiles(AppFol, "*.lic")
        If LicLst.Length = 1 Then
            Dim FinStr As String = ""
            Dim LicPth As String = LicLst(0)
            Using LicRea As New BinaryReader(IO.File.Open(LicPth, FileMode.Open, FileAccess.Read))
                ' Each character is stored as a 4-byte Single holding its code times 10000. For
                ' example, code 65 is stored as 650000 and read back as 650000*0.0001 = 65.
                ' Twenty-four characters take 96 bytes.
                For Rcd As Byte = 0 To ((LicRea.BaseStream.Length / 4) - 1)
                    FinStr = FinStr & Chr(CInt(LicRea.ReadSingle() * 0.0001))
                Next
                LicRea.Close()
            End Using
            If FinStr.Length = 24 Then
                LicStr = StrDecrypt(FinStr, "LICENSE_KEY_PLACEHOLDER")
                Me.Text = Me.Text & " [" & LicStr & "]"
                GotStr = True
            End If
        End If

        If Not GotStr Then
            Dim JunStr As String = ""
            JunStr = JunStr & "License Code:" & vbNewLine & vbNewLine
            JunStr = JunStr & "Enter the 24 character license code.  Do" & vbNewLine
            JunStr = JunStr & "not include quotation marks if the code" & vbNewLine
            JunStr = JunStr & "was supplied enclosed in them." & vbNewLine

            ' Places the input box near the form centre, offset by 100 to allow for the box size.
            Dim PosTop As Integer = Me.Top + (Me.Height / 2) - 100
            Dim PosLft As Integer = Me.Left + (Me.Width / 2) - 100

            Dim InpStr As String = InputBox(JunStr, "AlreMex License", "", PosLft, PosTop)
            If InpStr <> "" Then
                If InpStr.Length = 24 Then
                    LicStr = StrDecrypt(InpStr, "LICENSE_KEY_PLACEHOLDER")
                    Dim LicPth As String = AppFol
                    ' The file name depends on the decrypted product code. The raw entered text,
                    ' not the decrypted one, is what gets stored.
                    Dim AppStr As String = LicStr.Substring(0, 2)
                    If AppStr = "CT" Then
                        LicPth = LicPth & "C3DTools.lic"
                    ElseIf AppStr = "MW" Then
                        LicPth = LicPth & "MapWorks.lic"
                    ElseIf AppStr = "TP" Then
                        LicPth = LicPth & "toolpac.lic"
                    End If

                    File.Delete(LicPth)
                    ' FileMode.CreateNew fails if the file exists, which is why the file is
                    ' deleted just before.
                    Using LicWri As New BinaryWriter(File.Open(LicPth, FileMode.CreateNew, FileAccess.Write))
                        For Chr As Integer = 0 To (InpStr.Length - 1)
                            LicWri.Write(CSng(CInt(Asc(InpStr.Substring(Chr, 1))) * 10000))
                        Next
                        LicWri.Close()
                    End Using

                    ' Creation and write times are pinned to a fixed date.
                    Dim LicDat As New Date(2000, 1, 1)
                    File.SetCreationTime(LicPth, LicDat)
                    File.SetLastWriteTime(LicPth, LicDat)

                    MsgBox(Path.GetFileNameWithoutExtension(LicPth).ToUpper & " License File Created", 64, My.Application.Info.Title)
                Else
                    MsgBox("The code entered was not 24 characters", 48, My.Application.Info.ProductName)
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Works through checked rows in grid order. Index size 0 deletes an existing local file as
    ''' obsolete. Otherwise the entry is downloaded with size and date checks, and the row's result
    ''' is shown in column 2. The loop exits early once PrcAct is cleared, and the UI locks set in
    ''' StartStop_Click are released at the end.
    ''' </summary>
    Private Sub ProcessUpdate()
        Dim TarFil As String
        Dim SrcFil As String
        Dim FirRec As New FileRecord
        Dim LstIdx As Integer

        Dim NoCnt As Boolean = False
        For Inx As Integer = 0 To (WrkGrd.RowCount - 1)
            If WrkGrd(0, Inx).Value = True Then
                NoCnt = False
                Exit For
            End If
        Next

        If Not NoCnt Then

            Me.Cursor = Cursors.WaitCursor
            DoEvents()

            For CurInd As Integer = 0 To (WrkGrd.RowCount - 1)
                If Not PrcAct Then Exit For
                If WrkGrd(0, CurInd).Value = True Then
                    LstIdx = CInt(WrkGrd.Rows(CurInd).Tag)
                    FirRec = FilLst(LstIdx)
                    ActFil.Text = FirRec.SrcNam.ToUpper
                    SrcFil = SrcFol & FirRec.SrcKey
                    TarFil = FirRec.TarFil
                    ' A size-0 entry whose local file is already missing falls through to Download
                    ' with NewSiz 0, so no size check is made.
                    If (FirRec.SrcSiz = 0) And File.Exists(TarFil) Then
                        File.Delete(TarFil)
                        WrkGrd(2, CurInd).Value = "File Removed, Obsolete"
                        WrkGrd(2, CurInd).Style.ForeColor = SystemColors.WindowText
                    ElseIf Not Download(SrcFil, TarFil, FirRec.SrcSiz, FirRec.SrcDat) Then
                        WrkGrd(2, CurInd).Value = "Error Downloading File"
                        WrkGrd(2, CurInd).Style.ForeColor = Color.Red
                    Else
                        WrkGrd(2, CurInd).Value = "Processed, File Updated"
                        WrkGrd(2, CurInd).Style.ForeColor = SystemColors.WindowText
                        ' The row is unchecked under IsInit so that a finished DLL is not mistaken
                        ' for a user skip.
                        IsInit = True
                        WrkGrd(0, CurInd).Value = False
                        IsInit = False
                    End If
                End If
                ' Overall progress follows the row position, including unchecked rows. For
                ' example, row 5 of 20 gives 25.
                OvrBar.Value = ((CurInd + 1) / WrkGrd.RowCount) * 100
                DoEvents()
            Next

            StartStop.Text = "Start"
            StartStop.Enabled = True
            Me.Cursor = Cursors.Default
            DoEvents()

        Else
            MsgBox("Nothing To Do", 48, Me.Text)
        End If

        PrcAct = False

        ActFil.Text = ""
        CurBar.Value = 0
        OvrBar.Value = 0

        WebSel.Enabled = True
        GetZip.Enabled = True
        LocSel.Enabled = True

        ActLab.Enabled = False
        ActFil.Enabled = False
        CurLab.Enabled = False
        CurBar.Enabled = False
        OvrLab.Enabled = False
        OvrBar.Enabled = False
        SelAll.Enabled = True
        SelNon.Enabled = True

        WrkGrd.ReadOnly = False
    End Sub

    ''' <summary>
    ''' Reads a value under RegBas\RegApp\RegGrp. The first probe with Nothing detects a missing key
    ''' or value and returns DefVal. The returned Object is converted implicitly by callers.
    ''' </summary>
    Public Function RegGetValue(ByVal RegApp As String, ByVal RegGrp As Object, ByVal RegKey As Object, ByVal DefVal As Object) As Object
        RegGrp = RegBas & RegApp & "\" & RegGrp
        If My.Computer.Registry.GetValue(RegGrp, RegKey, Nothing) Is Nothing Then
            Return DefVal
        Else
            Return My.Computer.Registry.GetValue(RegGrp, RegKey, DefVal)
        End If
    End Function

    ''' <summary>
    ''' Registry.SetValue creates the key path if it does not exist yet.
    ''' </summary>
    Public Sub RegPutValue(ByVal RegApp As String, ByVal RegGrp As Object, ByVal RegKey As Object, ByVal SetVal As Object)
        RegGrp = RegBas & RegApp & "\" & RegGrp
        My.Computer.Registry.SetValue(RegGrp, RegKey, SetVal)
    End Sub

    ''' <summary>
    ''' Decodes Base64, then decrypts with Rijndael under its default mode. The key is the UTF-8
    ''' bytes of the 32-character hex MD5 of KeyStr, giving 32 bytes. The IV is a fixed 16 bytes.
    ''' Any exception, such as bad Base64 or bad padding, returns an empty string.
    ''' </summary>
    Private Function StrDecrypt(ByVal EncStr As String, ByVal KeyStr As String) As String
        Try
            Dim EncByt As Byte() = System.Convert.FromBase64String(EncStr)
            Dim HshKey As Byte() = System.Text.Encoding.UTF8.GetBytes(GetHash(KeyStr))
            Dim IniVeb As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
            Dim DetByt As Byte()
            ReDim DetByt(EncByt.Length - 1)
            Dim AesAlg As New System.Security.Cryptography.RijndaelManaged()
            Dim DecStr As System.IO.MemoryStream = New System.IO.MemoryStream(EncByt)
            Dim D_TRANS As ICryptoTransform = AesAlg.CreateDecryptor(HshKey, IniVeb)
            Dim StrDEC As CryptoStream = New CryptoStream(DecStr, D_TRANS, CryptoStreamMode.Read)
            ' The buffer is sized to the ciphertext, which is never shorter than the plaintext.
            ' Unfilled zero bytes are removed after decoding.
            StrDEC.Read(DetByt, 0, DetByt.Length)
            DecStr.Close()
            StrDEC.Close()
            Dim DetVlu As String = System.Text.Encoding.UTF8.GetString(DetByt)
            Return DetVlu.Replace(Chr(0), "")
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Decompresses a GZip file chunk by chunk into a newly created target, overwriting any
    ''' existing target.
    ''' </summary>
    Private Sub UncompressFile(ByVal SrcZip As String, ByVal TarFil As String)

        Dim SrcFil As FileStream = File.OpenRead(SrcZip)

        Dim FinFil As FileStream = File.Create(TarFil)

        Dim TmpVar As Integer

        ' VB array bounds are upper bounds, so the buffer holds the compressed size times 5 plus
        ' one byte. The read loop handles output larger than the buffer.
        Dim TmpBys(CInt(FileLen(SrcZip) * 5)) As Byte

        Using UnZip As New GZipStream(SrcFil, CompressionMode.Decompress, False)

            Console.WriteLine("Decompressing {0} to {1}.", SrcFil.Name, FinFil.Name)

            TmpVar = UnZip.Read(TmpBys, 0, TmpBys.Length)

            Do While TmpVar > 0
                FinFil.Write(TmpBys, 0, TmpVar)
                TmpVar = UnZip.Read(TmpBys, 0, TmpBys.Length)
            Loop

        End Using

        SrcFil.Close()
        FinFil.Close()

    End Sub

    ''' <summary>
    ''' Returns the MD5 of the UTF-8 text as 32 uppercase hex digits with the dashes removed, or an
    ''' empty string on error.
    ''' </summary>
    Private Function GetHash(ByVal plainText As String) As String

        Try

            Dim encodedBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(plainText)
            Dim hashValue As Byte()
            Dim sampleHash As New MD5CryptoServiceProvider
            hashValue = sampleHash.ComputeHash(encodedBytes)
            Dim fleshOutHash As String = Replace(BitConverter.ToString(hashValue), "-", "")
            Return fleshOutHash

        Catch

            Return ""

        End Try

    End Function
End Class
