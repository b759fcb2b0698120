Imports System.IO.Compression
Imports System.Net
Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test runs the updater from its start: the licence prompt is answered with Cancel and the test sets the
' form's licence state itself; the source is a folder made here (an update.dat and gzipped files) or a server on 127.0.0.1.
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' Settings key the updater reads at start and writes on close; the tests seed UpdLoc and the
    ''' skip list (SkpCnt with Skp000-style entries) here, then read FrmWid and FrmHgt back.
    ''' </summary>
    Private Const RegKey As String = "HKEY_CURRENT_USER\Software\AlreMex\WebUpdApp\Settings"
    ''' <summary>
    ''' Each test instance gets a fresh source folder named by a hyphen-free GUID, so files from one
    ''' test never show up in another.
    ''' </summary>
    Private ReadOnly Src As String = Path.Combine(Path.GetTempPath(), "upd-src-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The "(upd)" prefix in a listed key maps to this folder, which is why grid rows read
    ''' "upd\name" and downloaded files land here.
    ''' </summary>
    Private ReadOnly Tar As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "upd")
    ''' <summary>
    ''' The same instant is written into update.dat and set as a local file time. A local file with
    ''' exactly this time counts as up to date; one a day older counts as out of date.
    ''' </summary>
    Private ReadOnly Stamp As New Date(2024, 5, 1, 10, 0, 0)
    ''' <summary>
    ''' Collects every update.dat line offered so far, because each Offer rewrites the whole index
    ''' from it.
    ''' </summary>
    Private ReadOnly Dat As New List(Of String)

    Public Sub New()
        Directory.CreateDirectory(Src)
        Directory.CreateDirectory(Tar)
        ' Passing False means a missing key raises no error. Clearing the key before writing
        ' UpdLoc stops a skip list or form size from an earlier test leaking in.
        Registry.CurrentUser.DeleteSubKeyTree("Software\AlreMex", False)
        Registry.SetValue(RegKey, "UpdLoc", Local(Src))
        Harness.Answer = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Recursive deletes also remove whatever the updater wrote into the application folder.
        Directory.Delete(Src, True)
        Directory.Delete(Tar, True)
        Registry.CurrentUser.DeleteSubKeyTree("Software\AlreMex", False)
    End Sub

    ' a folder as the location box takes it (Mono maps the backslashes)
    Private Shared Function Local(folder As String) As String
        Return folder.Replace("/", "\") & "\"
    End Function

    ' a file the source offers: gzipped into the source folder and listed in update.dat
    Private Sub Offer(name As String, Optional obsolete As Boolean = False, Optional missing As Boolean = False)
        ' For "new.txt" the key is "(upd)new.txt.gz", which serves as both the file name in the
        ' source and its update.dat entry.
        Dim key As String = "(upd)" & name & ".gz"
        Dim gz As String = Path.Combine(Src, key)
        Using fs As FileStream = File.Create(gz), zip As New GZipStream(fs, CompressionMode.Compress)
            ' Content is "new " plus the name, so after an update "old.txt" must read "new
            ' old.txt".
            Dim b As Byte() = Text.Encoding.UTF8.GetBytes("new " & name)
            zip.Write(b, 0, b.Length)
        End Using
        ' Each line is key, date, time, size. The size is read after the Using block closes, so
        ' the gzip trailer is already flushed. Obsolete entries get size 0.
        Dat.Add(String.Join(",", key, Stamp.ToString("yyyy-MM-dd"), Stamp.ToString("HH:mm:ss"), If(obsolete, 0, New FileInfo(gz).Length)))
        ' Both flags remove the archive. A missing entry keeps its real size, so fetching it
        ' fails; an obsolete one is marked by size 0.
        If missing Or obsolete Then File.Delete(gz)
        ' The index is rewritten with CRLF after every line, including the last.
        File.WriteAllText(Path.Combine(Src, "update.dat"), String.Join(vbCrLf, Dat) & vbCrLf)
    End Sub

    ' a file already in the application folder
    Private Sub Have(name As String, stamp As Date)
        File.WriteAllText(Path.Combine(Tar, name), "old")
        ' The updater compares this time with the listed date and time to decide the row's state.
        File.SetLastWriteTime(Path.Combine(Tar, name), stamp)
    End Sub

    Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        ' Find searches nested controls. Indexing (0) throws if no control has the name, and CType
        ' throws if it is another type.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub Click(f As Form, name As String)
        Ctl(Of Button)(f, name).PerformClick()
        ' The pump after PerformClick lets queued UI work from the handler finish before the test
        ' asserts.
        Pump()
    End Sub

    Private Shared Sub Pump()
        ' Twenty rounds of DoEvents with 10 ms sleeps give at least about 200 ms of message
        ' processing.
        For i As Integer = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    Private Shared Function Rows(f As Form) As String()
        ' Each row becomes "checked|name|status", such as "True|upd\new.txt|". An empty status
        ' cell leaves nothing after the last bar.
        Return Ctl(Of DataGridView)(f, "WrkGrd").Rows.Cast(Of DataGridViewRow).Select(Function(r) $"{r.Cells(0).Value}|{r.Cells(1).Value}|{r.Cells(2).Value}").ToArray
    End Function

    ' shows the form as the program does, with the licence state set by the test, runs act on it, then closes it
    Private Sub Run(act As Action(Of Form))
        Harness.OnUi(Sub()
                         Harness.Watch()
                         Using f As New Global.update.update
                             ' The private field is set by reflection before Show, so the form's
                             ' Load sees the licence state. If the field is not found, GetField
                             ' returns Nothing and SetValue throws.
                             GetType(Global.update.update).GetField("LicStr", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, "TP21.0")
                             f.Show()
                             ' Pumping after Show lets the start-up listing fill the grid before
                             ' act inspects it.
                             Pump()
                             act(f)
                             ' Close runs inside the Using so the form's closing logic, which
                             ' saves settings, runs before disposal.
                             f.Close()
                         End Using
                     End Sub)
    End Sub

    ' serves the source folder over http on 127.0.0.1 (any path: by its last part), also for the web location's https address
    Private Function Serve(delay As Integer) As HttpListener
        ' Binding to port 0 lets the OS choose a free port. The probe is stopped right away so
        ' HttpListener can take that port.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim web As New HttpListener
        ' The wildcard host accepts requests addressed to 127.0.0.1.
        web.Prefixes.Add($"http://*:{port}/")
        web.Start()
        Threading.Tasks.Task.Run(Sub()
                                    Do While web.IsListening
                                        Dim c As HttpListenerContext
                                        Try
                                            ' GetContext throws once the caller's Using disposes
                                            ' the listener, and that exception ends the loop.
                                            c = web.GetContext()
                                        Catch
                                            Exit Do
                                        End Try
                                        ' The delay is applied before every response; StopEndsARun
                                        ' uses 300 ms so a Stop click lands during a download.
                                        Threading.Thread.Sleep(delay)
                                        ' Only the last path segment is used, unescaped. For
                                        ' example "/x/%28upd%29new.txt.gz" resolves to
                                        ' "(upd)new.txt.gz" in the source folder.
                                        Dim fil As String = Path.Combine(Src, Uri.UnescapeDataString(c.Request.Url.Segments.Last))
                                        If File.Exists(fil) Then
                                            Dim b As Byte() = File.ReadAllBytes(fil)
                                            c.Response.OutputStream.Write(b, 0, b.Length)
                                        Else
                                            ' A 404 is how an entry offered with missing:=True
                                            ' fails over HTTP.
                                            c.Response.StatusCode = 404
                                        End If
                                        c.Response.Close()
                                    Loop
                                End Sub)
        ' Port is shared state, so this only works with parallel test runs disabled, as the
        ' assembly attribute does.
        ToLocal.Port = port
        ' From here on, WebRequest.Create for any URL under this prefix goes through ToLocal
        ' instead of the network.
        WebRequest.RegisterPrefix("https://www.alremex.com/", New ToLocal)
        ' Overwrites the folder location, so the form starts on the local HTTP source.
        Registry.SetValue(RegKey, "UpdLoc", $"http://127.0.0.1:{port}/")
        Return web
    End Function

    Private Class ToLocal
        Implements IWebRequestCreate
        Public Shared Port As Integer
        Public Function Create(uri As Uri) As WebRequest Implements IWebRequestCreate.Create
            ' Keeps the path and query and swaps only scheme, host and port, so
            ' "/dir/update.dat?q" is requested from the local listener.
            Return WebRequest.Create($"http://127.0.0.1:{Port}{uri.PathAndQuery}")
        End Function
    End Class

    ' answers the folder dialog with OK and the zip file dialog with zip
    Private Shared Function SaveZipAs(zip As String) As Func(Of Form, Boolean)
        Return Function(d)
                   ' In a single-line If, both statements after Then belong to the condition, so
                   ' Return True runs only for the folder dialog.
                   If d.Text = "Browse For Folder" Then Harness.Press(d, "OK") : Return True
                   If d.Text <> "Designate Zip File" Then Return False
                   ' Types the zip path into the combo box whose text is still empty, then saves.
                   ' Returning False leaves any other dialog to the harness.
                   Harness.Find(d, Function(c) TypeOf c Is ComboBox AndAlso c.Text = "").Text = zip
                   Harness.Press(d, "Save")
                   Return True
               End Function
    End Function

    <Fact> Public Sub StartWithoutLicencePromptsThenEnds()
        ' Runs the test assembly as its own process, so Harness.Main drives the real start-up
        ' path.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "update.Tests.exe") & """")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using pr As Process = Process.Start(psi)
            ' Standard output is read to the end before WaitForExit, so a full pipe cannot block
            ' the child.
            Dim out As String = pr.StandardOutput.ReadToEnd
            Assert.True(pr.WaitForExit(60000))
            Assert.Contains("License Code:", out)
            Assert.DoesNotContain("No Source Files Found", out)
            Assert.Equal(0, pr.ExitCode)
        End Using
    End Sub

    <Fact> Public Sub ListsEachFileWithItsState()
        ' new.txt has no local copy. old.txt and gone.txt are a day older, same.txt matches Stamp,
        ' and skip.dll is named in the seeded skip list.
        Offer("new.txt") : Offer("old.txt") : Offer("same.txt") : Offer("gone.txt", obsolete:=True) : Offer("skip.dll")
        Have("old.txt", Stamp.AddDays(-1)) : Have("same.txt", Stamp) : Have("gone.txt", Stamp.AddDays(-1))
        ' One skip entry, stored under the three-digit index 000.
        Registry.SetValue(RegKey, "SkpCnt", 1)
        Registry.SetValue(RegKey, "Skp000", "upd\skip.dll")
        Run(Sub(f)
                Assert.Equal({"True|upd\new.txt|", "True|upd\old.txt|", "False|upd\same.txt|Already Up To Date",
                              "True|upd\gone.txt|", "False|upd\skip.dll|File Will Be Skipped"}, Rows(f))
            End Sub)
    End Sub

    <Fact> Public Sub SelectAllAndNoneKeepTheSkipList()
        Offer("same.txt") : Offer("skip.dll")
        Have("same.txt", Stamp)
        Run(Sub(f)
                ' After SelNon the out-of-date row is marked as skipped while the up-to-date row
                ' keeps its own status; SelAll then clears the skip note.
                Click(f, "SelNon")
                Assert.Equal({"False|upd\same.txt|Already Up To Date", "False|upd\skip.dll|File Will Be Skipped"}, Rows(f))
                Click(f, "SelAll")
                Assert.Equal({"True|upd\same.txt|Already Up To Date", "True|upd\skip.dll|"}, Rows(f))
            End Sub)
        ' Closing after SelAll saves an empty skip list.
        Assert.Equal(0, Registry.GetValue(RegKey, "SkpCnt", Nothing))
    End Sub

    <Fact> Public Sub LocationChoicesAndHelp()
        Offer("new.txt")
        Dim other As String = Directory.CreateDirectory(Path.Combine(Src, "other")).FullName
        ' The second index lists a file of size 9 with no archive, enough for the listing to
        ' change.
        File.WriteAllText(Path.Combine(other, "update.dat"), "(upd)oth.txt.gz,2024-05-01,10:00:00,9" & vbCrLf)
        Dim zip As String = Path.Combine(Src, "out.zip")
        Harness.Answer = SaveZipAs(zip)
        Using web As HttpListener = Serve(0)
            Run(Sub(f)
                    Dim loc As TextBox = Ctl(Of TextBox)(f, "SrcLoc")
                    Assert.Equal({"True|upd\new.txt|"}, Rows(f))
                    Click(f, "GetZip")
                    Using z As ZipArchive = ZipFile.OpenRead(zip)
                        Assert.Equal({"(upd)new.txt.gz", "update.dat"}, z.Entries.Select(Function(e) e.FullName).OrderBy(Function(n) n).ToArray)
                    End Using
                    loc.Text = Local(other)
                    Click(f, "LocSel")
                    ' StartsWith allows the box to hold more than the typed folder after LocSel.
                    Assert.StartsWith(Local(other), loc.Text)
                    Assert.Equal({"True|upd\oth.txt|"}, Rows(f))
                    Click(f, "WebSel")
                    ' The web choice shows its server name, yet its requests still reach the local
                    ' listener through ToLocal.
                    Assert.Equal("server.alremex.com", loc.Text)
                    Assert.Equal({"True|upd\new.txt|"}, Rows(f))
                    Click(f, "SrcHlp")
                    ' The help text is found among the messages the harness recorded.
                    Assert.Contains(Harness.Seen, Function(s) s.StartsWith("Source Selection: You can specify"))
                End Sub)
        End Using
    End Sub

    <Fact> Public Sub StartUpdatesRemovesAndReportsErrors()
        Offer("new.txt") : Offer("old.txt") : Offer("gone.txt", obsolete:=True) : Offer("lost.txt", missing:=True)
        Have("old.txt", Stamp.AddDays(-1)) : Have("gone.txt", Stamp.AddDays(-1))
        Run(Sub(f)
                ' This run uses the folder source: no server is started.
                Click(f, "StartStop")
                ' Processed rows are unchecked; the removed and failed rows stay checked.
                Assert.Equal({"False|upd\new.txt|Processed, File Updated", "False|upd\old.txt|Processed, File Updated",
                              "True|upd\gone.txt|File Removed, Obsolete", "True|upd\lost.txt|Error Downloading File"}, Rows(f))
                Assert.Equal("Start", Ctl(Of Button)(f, "StartStop").Text)
            End Sub)
        Assert.Equal("new old.txt", File.ReadAllText(Path.Combine(Tar, "old.txt")))
        ' A new file takes the listed time as its last write time.
        Assert.Equal(Stamp, File.GetLastWriteTime(Path.Combine(Tar, "new.txt")))
        Assert.False(File.Exists(Path.Combine(Tar, "gone.txt")))
        Assert.False(File.Exists(Path.Combine(Tar, "lost.txt")))
    End Sub

    <Fact> Public Sub AFailedWebDownloadIsLeftOutOfTheZip()
        Offer("new.txt") : Offer("lost.txt", missing:=True)
        Dim zip As String = Path.Combine(Src, "out.zip")
        Harness.Answer = SaveZipAs(zip)
        Using web As HttpListener = Serve(0)
            ' Over HTTP the missing entry's 404 leaves it out of the zip, while update.dat is
            ' still included.
            Run(Sub(f) Click(f, "GetZip"))
        End Using
        Using z As ZipArchive = ZipFile.OpenRead(zip)
            Assert.Equal({"(upd)new.txt.gz", "update.dat"}, z.Entries.Select(Function(e) e.FullName).OrderBy(Function(n) n).ToArray)
        End Using
    End Sub

    <Fact> Public Sub StopEndsARun()
        Offer("one.txt") : Offer("two.txt")
        Using web As HttpListener = Serve(300)
            Run(Sub(f)
                    Dim stopper As New Timer With {.Interval = 50}
                    AddHandler stopper.Tick, Sub()
                                                 ' Stop is clicked once ActFil shows a file, during
                                                 ' the first slow download. The timer stops itself
                                                 ' first so it clicks only once.
                                                 If Ctl(Of TextBox)(f, "ActFil").Text <> "" Then stopper.Stop() : Ctl(Of Button)(f, "StartStop").PerformClick()
                                             End Sub
                    stopper.Start()
                    Click(f, "StartStop")
                    ' The file in progress still finishes, and the next one is never started.
                    Assert.Equal({"False|upd\one.txt|Processed, File Updated", "True|upd\two.txt|"}, Rows(f))
                End Sub)
        End Using
        Assert.False(File.Exists(Path.Combine(Tar, "two.txt")))
    End Sub

    <Fact> Public Sub ClosingSavesTheSettings()
        Offer("skip.dll")
        Dim size As Drawing.Size
        Run(Sub(f)
                ' Unchecking the only row, an out-of-date one, is what puts it on the saved skip
                ' list.
                Ctl(Of DataGridView)(f, "WrkGrd")(0, 0).Value = False
                f.Width = 400
                ' The size is read after the width change so the test compares with the size the
                ' form actually had.
                size = f.Size
            End Sub)
        ' The location is saved in the same trailing-backslash form it was given.
        Assert.Equal(Local(Src), Registry.GetValue(RegKey, "UpdLoc", Nothing))
        Assert.Equal(size.Width, Registry.GetValue(RegKey, "FrmWid", Nothing))
        Assert.Equal(size.Height, Registry.GetValue(RegKey, "FrmHgt", Nothing))
        Assert.Equal(1, Registry.GetValue(RegKey, "SkpCnt", Nothing))
        Assert.Equal("upd\skip.dll", Registry.GetValue(RegKey, "Skp000", Nothing))
    End Sub

    <Fact> Public Sub SourceWithoutIndexSaysNoSourceFiles()
        ' No Offer call, so the source has no update.dat and the grid stays empty.
        Run(Sub(f) Assert.Empty(Rows(f)))
        Assert.Contains(Harness.Seen, Function(s) s.EndsWith("No Source Files Found OK"))
    End Sub
End Class

Partial Public Module Harness
    ' mono update.Tests.exe: starts update.exe as its own start does, answering each dialog with Cancel.
    Public Sub Main()
        Watch()
        ' The outer array is the parameter list; its single element is the empty string array
        ' passed as Main's args.
        GetType(Global.update.update).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
    End Sub
End Module
