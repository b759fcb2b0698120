Imports System.IO
Imports System.IO.Compression

''' <summary>File, process and message-loop helpers.</summary>
Public Module GenSystem

    ''' <summary>Lets pending window messages run, so forms and the command line repaint during long work.</summary>
    Public Sub DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Copies an existing file to the same name with extension .bak. OvrWrt True replaces an
    ''' older backup; False keeps it. A missing file is left alone.
    ''' </summary>
    Public Sub BackupFile(ByVal FilNam As String, ByVal OvrWrt As Boolean)
        If Not File.Exists(FilNam) Then Exit Sub
        Dim BakNam As String = Path.ChangeExtension(FilNam, ".bak")
        If OvrWrt OrElse Not File.Exists(BakNam) Then File.Copy(FilNam, BakNam, True)
    End Sub

    ''' <summary>
    ''' A file dialog filter from extension (no dot) and description pairs, e.g. {"stl",
    ''' "Stereolithography"} gives "Stereolithography (*.stl)|*.stl".
    ''' </summary>
    Public Function ExtFilters(ByVal ExtDic As Dictionary(Of String, String)) As String
        Return String.Join("|", ExtDic.Select(Function(ExtKvp) ExtKvp.Value & " (*." & ExtKvp.Key & ")|*." & ExtKvp.Key))
    End Function

    ''' <summary>
    ''' Opens a file, folder or URL with the program the system associates with it: on Unix with
    ''' the desktop's opener, xdg-open, since Mono's shell start opens no document or URL there.
    ''' </summary>
    Public Sub FileLaunch(ByVal FilNam As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start(New ProcessStartInfo("xdg-open", """" & FilNam & """") With {.UseShellExecute = False})
        Else
            Process.Start(New ProcessStartInfo(FilNam) With {.UseShellExecute = True})
        End If
    End Sub

    Public Sub SwapWith(ByRef Val1 As Double, ByRef Val2 As Double)
        Dim TmpVal As Double = Val1
        Val1 = Val2 : Val2 = TmpVal
    End Sub

    ''' <summary>Packs the contents of folder SrcDir into the zip file ZipNam, replacing that file.</summary>
    Public Sub CompressZip(ByVal SrcDir As String, ByVal ZipNam As String)
        If File.Exists(ZipNam) Then File.Delete(ZipNam)
        ZipFile.CreateFromDirectory(SrcDir, ZipNam)
    End Sub

    ''' <summary>Unpacks the zip file ZipNam into folder TrgDir, overwriting files already there.</summary>
    Public Sub DecompressZip(ByVal ZipNam As String, ByVal TrgDir As String)
        Using ZipArc As ZipArchive = ZipFile.OpenRead(ZipNam)
            For Each ZipEnt As ZipArchiveEntry In ZipArc.Entries
                Dim EntPth As String = Path.GetFullPath(Path.Combine(TrgDir, ZipEnt.FullName))
                If ZipEnt.Name = "" Then
                    Directory.CreateDirectory(EntPth)
                Else
                    Directory.CreateDirectory(Path.GetDirectoryName(EntPth))
                    ZipEnt.ExtractToFile(EntPth, True)
                End If
            Next
        End Using
    End Sub

End Module
