Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD

''' <summary>
''' AutoCAD matches the string in each CommandMethod attribute, not the Sub name, so renaming a Sub
''' does not change what the user types. Several Subs are named differently from their command, such
''' as TPCuiLod for TPCUI and SurConHul for SolConHul. The regions group commands by prefix (Ann,
''' Blk, Dwg, Img, Lay, Pth and so on).
''' </summary>
Public Class AppCommands

    ''' <summary>
    ''' Each PaletteSet field starts as Nothing and is filled by its command on the first run. No
    ''' code here sets it back to Nothing, so closing a palette only hides it, and the next run
    ''' reuses the same set and the control inside it for the rest of the session.
    ''' </summary>
    Shared KeyNot As PaletteSet = Nothing
    Shared FldCus As PaletteSet = Nothing
    Shared AttEva As PaletteSet = Nothing
    Shared DwgStr As PaletteSet = Nothing
    Shared KeyPal As PaletteSet = Nothing
    Shared NumPal As PaletteSet = Nothing
    Shared OsnPal As PaletteSet = Nothing
    Shared PikPal As PaletteSet = Nothing
    Shared RelPal As PaletteSet = Nothing
    Shared LaySta As PaletteSet = Nothing
    Shared DwgHis As PaletteSet = Nothing
    Shared ImgBro As PaletteSet = Nothing
    Shared LyoMgr As PaletteSet = Nothing
    Shared DatEdt As PaletteSet = Nothing
    Shared SubSel As PaletteSet = Nothing

#Region "Support"

    ''' <summary>
    ''' TPCLEAR skips the VersionValid() check that guards most commands. It hands the active editor
    ''' ActEdt straight to DrawClear.
    ''' </summary>
    <CommandMethod("TPCLEAR")>
    Public Shared Sub TPCLEAR()
        DrawClear(ActEdt)
    End Sub

    ''' <summary>
    ''' Typed as TPCUI. The command unloads the product's menu group, can rewrite the icons inside
    ''' the .cuix archive on disk in the chosen colour, and then loads the archive again and puts
    ''' its menus in the menu bar.
    ''' </summary>
    <CommandMethod("TPCUI")>
    Public Shared Sub TPCuiLod()

        ' The capital letters in each keyword are the shortcut the user may type, for example L
        ' for bLue and N for greeN. StringResult returns the keyword spelled exactly as declared
        ' here, mixed case included.
        Dim IcoNam As New PromptKeywordOptions("DS> Icon Color:")
        IcoNam.Keywords.Add("Black")
        IcoNam.Keywords.Add("bLue")
        IcoNam.Keywords.Add("Cyan")
        IcoNam.Keywords.Add("Gray")
        IcoNam.Keywords.Add("greeN")
        IcoNam.Keywords.Add("Red")
        IcoNam.Keywords.Add("Skip")
        IcoNam.Keywords.Add("White")
        IcoNam.Keywords.Add("Yellow")
        ' Skip is the default keyword. The recolour test further down compares StringResult with
        ' exactly "Skip", the same spelling as declared, so the default leads straight to a plain
        ' reload.
        IcoNam.Keywords.Default = "Skip"
        ' The editor prompt blocks until the user answers. Its PromptResult decides both whether
        ' the command continues and which colour matrix is used.
        Dim DrPrDisStat As PromptResult = ActEdt.GetKeywords(IcoNam)
        ' Only Cancel stops the command here. Any other status still unloads and reloads the menu
        ' group, but the recolouring below also requires the status to be OK.
        If DrPrDisStat.Status <> PromptStatus.Cancel Then

            'Get path to CUIX target
            Dim SrcDirPth As String = My.Application.Info.DirectoryPath & "\"

            'Get CUIX Archive name
            Dim CuixArcNam As String = My.Application.Info.ProductName

            'Already open? Yes - Unload
            Dim CucArcAlrOpnObj As Object = Nothing
            ' The menu groups are walked late-bound as Object through the application's COM
            ' object, so Name and Unload are resolved at run time. The name comparison upper-cases
            ' both sides, so a group named "ABC" matches a product name "abc". The loop stops at
            ' the first match.
            For Each MnuGrpObj As Object In Application.AcadApplication.MenuGroups
                If MnuGrpObj.Name.ToUpper() = CuixArcNam.ToUpper Then
                    CucArcAlrOpnObj = MnuGrpObj
                    Exit For
                End If
            Next
            ' The group is unloaded before the archive on disk is rewritten, so the Load at the
            ' end of the command starts with no group of this name open. If no group matched,
            ' nothing is unloaded and the command goes on.
            If CucArcAlrOpnObj IsNot Nothing Then
                CucArcAlrOpnObj.Unload()
            End If

            'User Specified Colors?
            If DrPrDisStat.Status = PromptStatus.OK AndAlso DrPrDisStat.StringResult <> "Skip" Then

                'Update CPUI title
                Dim DrPrDisSta As Date = Now
                ' The start time taken just above is later subtracted from the finish time to
                ' report how long the recolouring took. The same "Updating Ribbon Icons" prefix is
                ' echoed again with that duration once the work is done.
                EchoString(ActEdt, "DS> Updating Ribbon Icons ... ", False)
                DoEvents()

                'Get the cuix icon source
                Dim CurIcoSrcPth As String = SrcDirPth & "IconSource.zip"

                'Create a temporary path
                Dim CurIcoTmpPth As String = System.IO.Path.GetTempPath & DateTimeKey(Nothing)
                ' The working folder sits under the user's temp path and is named by DateTimeKey.
                ' It is removed recursively once the archive has been rebuilt, so nothing from
                ' this run stays in it.
                System.IO.Directory.CreateDirectory(CurIcoTmpPth)

                'Decompress CUIX file using zip to temporary path
                Dim CuiXSrcPth As String = SrcDirPth & CuixArcNam & ".cuix"
                ' A .cuix file is a zip archive, so it is unpacked the same way as IconSource.zip.
                ' Both are unpacked into the same folder, so the single recompression below packs
                ' the menu content and the icon files back together into the .cuix.
                DecompressZip(CuiXSrcPth, CurIcoTmpPth)

                'Decompress IconSource.zip
                DecompressZip(CurIcoSrcPth, CurIcoTmpPth)

                'Set Image color matrix
                Dim irMatrix As System.Drawing.Imaging.ColorMatrix = Nothing
                ' The keyword is upper-cased because StringResult keeps the declared mixed case,
                ' such as bLue and greeN. In a ColorMatrix, rows one to four are the input
                ' channels R, G, B and A, the fifth row is an offset added to each output, and
                ' results are clamped to 0..1.
                Select Case DrPrDisStat.StringResult.ToUpper
                    Case "BLUE"
                        ' The red and green inputs are dropped, blue is halved, and offsets of 0.5
                        ' for green and 1.5 for blue are added. After clamping, every pixel
                        ' becomes R 0, G 0.5, B 1 with its own alpha. A black pixel gives B 1.5
                        ' and a white pixel gives B 2.0; both clamp to the same blue.
                        irMatrix = New System.Drawing.Imaging.ColorMatrix(New Single()() {New Single(4) {}, New Single(4) {}, New Single() {0, 0, 0.5, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {0, 0.5, 1.5, 0, 1}})
                    Case "CYAN"
                        ' Only the blue input is kept, and offsets of 1 are added to green and
                        ' blue. After clamping, every pixel is R 0, G 1, B 1, so the icon turns
                        ' into one flat cyan shape shaped by its alpha.
                        irMatrix = New System.Drawing.Imaging.ColorMatrix(New Single()() {New Single(4) {}, New Single(4) {}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {0, 1, 1, 0, 1}})
                    Case "GRAY"
                        ' All three colour rows are zero and each colour channel gets an offset of
                        ' 0.5. Every pixel therefore becomes mid grey (0.5, 0.5, 0.5), and only
                        ' its transparency is carried over from the source icon.
                        irMatrix = New System.Drawing.Imaging.ColorMatrix(New Single()() {New Single(4) {}, New Single(4) {}, New Single(4) {}, New Single() {0, 0, 0, 1, 0}, New Single() {0.5, 0.5, 0.5, 0, 1}})
                    Case "GREEN"
                        ' Only the green output receives an offset, and it is 1. With every colour
                        ' input dropped, each pixel becomes pure green (0, 1, 0) and keeps its
                        ' alpha.
                        irMatrix = New System.Drawing.Imaging.ColorMatrix(New Single()() {New Single(4) {}, New Single(4) {}, New Single(4) {}, New Single() {0, 0, 0, 1, 0}, New Single() {0, 1, 0, 0, 1}})
                    Case "RED"
                        ' This is the identity matrix plus a red offset of 1, so red saturates
                        ' while green and blue are kept. For example, black (0, 0, 0) becomes (1,
                        ' 0, 0) and mid grey (0.5, 0.5, 0.5) becomes (1, 0.5, 0.5).
                        irMatrix = New System.Drawing.Imaging.ColorMatrix(New Single()() {New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {1, 0, 0, 0, 1}})
                    Case "WHITE"
                        ' Each colour channel is negated and then has 1 added, which inverts the
                        ' colour while alpha stays as it is. Black (0, 0, 0) becomes white (1, 1,
                        ' 1), and (0.2, 0.4, 0.6) becomes (0.8, 0.6, 0.4).
                        irMatrix = New System.Drawing.Imaging.ColorMatrix(New Single()() {New Single() {-1, 0, 0, 0, 0}, New Single() {0, -1, 0, 0, 0}, New Single() {0, 0, -1, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {1, 1, 1, 0, 1}})
                    Case "YELLOW"
                        ' The red input is dropped, green and blue are kept, and offsets of 1, 1
                        ' and 0.5 are added. After clamping, red and green are always 1 and blue
                        ' is at least 0.5, so black becomes (1, 1, 0.5).
                        irMatrix = New System.Drawing.Imaging.ColorMatrix(New Single()() {New Single(4) {}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {1, 1, 0.5, 0, 1}})
                End Select

                ' Black has no Case above, so choosing it leaves irMatrix as Nothing: the PNGs are
                ' left as they are, while the archive is still unpacked and rebuilt. GetFiles
                ' without a search option lists only the top level of the temp folder, so PNGs in
                ' subfolders are not recoloured.
                If irMatrix IsNot Nothing Then

                    'Process each .png file found in CurIcoTmpPth temp folder
                    For Each PngFil As String In System.IO.Directory.GetFiles(CurIcoTmpPth, "*.png")

                        'Create the source image
                        Dim ImgObj As System.Drawing.Bitmap = System.Drawing.Bitmap.FromFile(PngFil)

                        'Create the output bitmap
                        Dim ImgBit As New Bitmap(ImgObj.Width, ImgObj.Height)
                        ' Drawing the source image through ImageAttributes applies the colour
                        ' matrix to every pixel. The result goes into a new bitmap of the same
                        ' width and height, and the source file is not touched until the save
                        ' below.
                        Using ImgGra As Graphics = Graphics.FromImage(ImgBit)
                            Dim irAttributes As New System.Drawing.Imaging.ImageAttributes
                            irAttributes.SetColorMatrix(irMatrix)
                            Dim irRectangle As Rectangle = New Rectangle(0, 0, ImgObj.Width, ImgObj.Height)
                            ' The source rectangle covers the whole image in pixels and matches
                            ' the destination rectangle, so the icon is recoloured without being
                            ' scaled, cropped or moved.
                            ImgGra.DrawImage(ImgObj, irRectangle, 0, 0, ImgObj.Width, ImgObj.Height, GraphicsUnit.Pixel, irAttributes)
                            ImgBit = ImgBit.Clone
                        End Using

                        'Dispose of the image object and save the bitmap to the png file
                        ImgObj.Dispose()
                        ' Bitmap.FromFile keeps the file open until the image is disposed.
                        ' Disposing the source first, on the line above, is what lets Save
                        ' overwrite the same PNG path.
                        ImgBit.Save(PngFil)
                        ImgBit.Dispose()

                    Next PngFil

                End If

                'Recompress temporary folder file to the archive file
                CompressZip(CurIcoTmpPth, CuiXSrcPth)

                'Delete files in temporary path
                System.IO.Directory.Delete(CurIcoTmpPth, True)

                'Update CPUI title
                Dim DrPrDisFin As Date = Now
                ' The elapsed time is the difference between two Now readings. For example,
                ' 3.14159 seconds prints as "3.1416 Seconds": the custom format rounds to four
                ' decimals and copies the trailing letters literally.
                Dim DrPrDisDur As TimeSpan = DrPrDisFin.Subtract(DrPrDisSta)
                Dim DstRnd As Double = DrPrDisDur.TotalSeconds
                ' The full prefix is written again with the duration appended, so the command line
                ' shows a single finished message for the recolour step.
                EchoString(ActEdt, "DS> Updating Ribbon Icons ... " & DstRnd.ToString("0.0000 Seconds"), True)
                DoEvents()

            End If

            'Get an object for the cuix file
            Dim CuiObj As Object = Application.AcadApplication.MenuGroups.Load(SrcDirPth & CuixArcNam & ".cuix")

            'Activate any content
            Dim SrcObj As Object
            ' Every menu of the freshly loaded group is inserted into the menu bar, and this runs
            ' whether the icons were recoloured or skipped. Like the lookup above, it is
            ' late-bound on Object, so a member that does not exist only fails at run time.
            For Each SrcObj In CuiObj.Menus
                SrcObj.InsertInMenuBar(99)
            Next SrcObj

        End If

    End Sub

    ''' <summary>
    ''' Opens the help index topic. The LISP function dstp_showhelp reaches the same ShowHelp, but
    ''' with a topic chosen by the caller.
    ''' </summary>
    <CommandMethod("SupShoHlp")>
    Public Shared Sub SupShoHlp()
        ShowHelp(ActEdt, "@index.htm")
    End Sub

    <CommandMethod("SupMaiPac")>
    Public Shared Sub SupMaiPac()
        ' A mailto URI passed to Process.Start opens a new message in the system's default mail
        ' program. No text is taken from the user.
        Dim EmlAdr As String = "mailto:support@toolvendor.example"
        Process.Start(EmlAdr)
    End Sub

    <CommandMethod("AboutToolPac")>
    Public Shared Sub AboutToolPac()
        ' ShowModalDialog blocks AutoCAD until the About form closes. Like the other Support
        ' entries, this command has no VersionValid() check.
        Application.ShowModalDialog(New AppAbout)
    End Sub

    ''' <summary>
    ''' The function takes no arguments and returns type code 5021 with True. A LISP caller that
    ''' gets a result at all therefore knows this assembly is loaded and its functions are
    ''' registered.
    ''' </summary>
    <LispFunction("dstp_loaded")>
    Public Shared Function dstp_loaded(ByVal ArgBuf As ResultBuffer) As ResultBuffer

        'Check if toolpac is active
        'Argument(s):
        '   1. Empty - No other arguments required
        'Returns:
        '   1. boolean value
        '       T = Toolpac is running
        '       Nil = Unknown

        Return New ResultBuffer(New TypedValue(5021, True))

    End Function

    <LispFunction("dstp_echoline")>
    Public Shared Function dstp_echoline(ByVal ArgBuf As ResultBuffer) As ResultBuffer

        'Echo a text string in command as a new line
        'Argument(s): 1. The text to add, format using respective boundary characters
        '   1. String - Text to echo
        'Returns:
        '   1. boolean value
        '       T = Echo successful
        '       Nil = Unknown

        'Get input argument(s)
        Dim DsInp As Array = ArgBuf.AsArray
        ' Only the first argument is read, and at least one is required. Its Value is turned into
        ' text with ToString, so a number passed from LISP is echoed in its default .NET string
        ' form.
        Dim TypVal As TypedValue = CType(DsInp.GetValue(0), TypedValue)
        Dim StrCon As String = TypVal.Value.ToString

        'Process request
        EchoString(ActEdt, vbNewLine & StrCon, True)

        'Return value
        Return New ResultBuffer(New Autodesk.AutoCAD.DatabaseServices.TypedValue(5021, True))

    End Function

    ''' <summary>
    ''' A file path is returned instead of a list, so any number of chosen files reaches LISP as one
    ''' string. The caller has to open and read that file itself.
    ''' </summary>
    <LispFunction("dstp_getfilem")>
    Public Shared Function dstp_getfilem(ByVal ArgBuf As ResultBuffer) As String

        'File Manager - Returns a path to a temporary file with the selected files
        'Argument(s):
        '   1. String - "Prompt" to show in the dialog
        '   2. String - OPTIONAL "Path" representing a sub-directory of which to begin (this argument can be an empty string)
        '   3. String - OPTIONAL "Extension" the extension of files to accept
        'Returns:
        '   1. String - Path to temporary file listing each file chosen

        'Get input argument(s)
        Dim InpAgr As Array = ArgBuf.AsArray
        ' The first argument, the dialog title, is required. The path and extension start as empty
        ' strings and stay empty when the caller supplies fewer arguments.
        Dim TvlDlgTit As TypedValue = CType(InpAgr.GetValue(0), TypedValue)
        Dim MesTit As String = TvlDlgTit.Value.ToString
        Dim StrPth As String = ""
        Dim StrExt As String = ""

        ' With exactly two arguments, the second one is read as the extension, not as the start
        ' path. Only with three arguments are path and extension both taken, and in that case the
        ' path may be nil.
        If InpAgr.Length = 2 Then
            Dim TvlDlgExt As TypedValue = CType(InpAgr.GetValue(1), TypedValue)
            StrExt = TvlDlgExt.Value.ToString

        ElseIf InpAgr.Length = 3 Then
            Dim TvlFolVar As TypedValue = CType(InpAgr.GetValue(1), TypedValue)
            Dim TvlDlgExt As TypedValue = CType(InpAgr.GetValue(2), TypedValue)
            ' A path whose Value is Nothing leaves StrPth empty, which later fails IsValid, so the
            ' dialog opens in its own default folder.
            If TvlFolVar.Value Is Nothing = False Then
                StrPth = TvlFolVar.Value.ToString
            End If
            StrExt = TvlDlgExt.Value.ToString

        End If

        'Define folder browse dialog
        Dim RtnVal As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer

        ' Multiselect is switched on below, so FileNames can hold one or many paths. Each of them
        ' ends up in the output file.
        Dim FilMngObj As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        With FilMngObj
            .Title = MesTit
            If IsValid(StrPth) = True Then
                .InitialDirectory = StrPth
            End If
            ' The extension fills both halves of the filter, the description and the pattern. For
            ' example, "dwg" gives "*.dwg|*.dwg", so only that one file type can be picked.
            .Filter = "*." & StrExt & "|*." & StrExt
            .Multiselect = True
            If .ShowDialog = DialogResult.OK Then
                ' GetTempFileName creates an empty, uniquely named file in the temp folder and
                ' returns its path. The writer then overwrites it, since append is False, using
                ' the system's default ANSI encoding.
                Dim FilSel As String = IO.Path.GetTempFileName
                Using TxtStmWrt As New System.IO.StreamWriter(FilSel, False, System.Text.Encoding.Default)
                    ' The first line holds the count and every following line holds one full path.
                    ' For example, picking two files writes "2" and then the two paths, so a
                    ' reader knows how many lines to read before it starts.
                    TxtStmWrt.WriteLine(.FileNames.Length)
                    For Each FilStr As String In .FileNames
                        TxtStmWrt.WriteLine(FilStr)
                    Next FilStr
                    TxtStmWrt.Close()
                End Using
                ' The temp file is not deleted here. It has to stay on disk so the LISP caller can
                ' read it after this function returns.
                Return FilSel
            Else
                ' Cancelling the dialog returns an empty string instead of a path, so callers must
                ' test for it before trying to open the list file.
                Return String.Empty
            End If
        End With

    End Function

    ''' <summary>
    ''' Returns the selected folder as a plain string, and an empty string when the dialog is
    ''' cancelled.
    ''' </summary>
    <LispFunction("dstp_getfolder")>
    Public Shared Function dstp_getfolder(ByVal ArgBuf As ResultBuffer) As String

        'Directory Manager - Returns the path to a selected folder
        'Argument(s):
        '   1. String - "Prompt" to show in the dialog
        '   2. String - OPTIONAL "Path" representing a sub-directory of which to begin (this argument can be an empty string)
        'Returns:
        '   1. String - Path to the selected folder

        'Get input argument(s)
        Dim InpAgr As Array = ArgBuf.AsArray
        Dim TvlDlgTit As TypedValue = CType(InpAgr.GetValue(0), TypedValue)
        Dim MesTit As String = TvlDlgTit.Value.ToString
        Dim StrPth As String = ""
        ' Only an argument count of exactly two supplies a start path. Any further arguments are
        ' ignored.
        If InpAgr.Length = 2 Then
            Dim TvlFolPth As TypedValue = CType(InpAgr.GetValue(1), TypedValue)
            StrPth = TvlFolPth.Value.ToString
        End If

        'Define path selected variable
        Dim PthSel As String = ""

        'Define folder browse dialog
        Dim FolMngDat As FolderBrowserDialog = New FolderBrowserDialog
        With FolMngDat
            ' Hiding the New Folder button means the user can only pick a folder that already
            ' exists.
            .ShowNewFolderButton = False
            .Description = TvlDlgTit.Value.ToString
            ' The start path is used only when IsValid accepts it. Otherwise the browser opens at
            ' its own default location.
            If IsValid(StrPth) = True Then
                .SelectedPath = StrPth
            End If
            ' OK returns the chosen folder straight away. Any other dialog result falls through to
            ' PthSel, which is still the empty string set above.
            If .ShowDialog = DialogResult.OK Then
                Return .SelectedPath
            End If
        End With

        'Return statement
        Return PthSel

    End Function

    ''' <summary>
    ''' Any arguments passed in are ignored. The function builds one flat ResultBuffer of font
    ''' family names.
    ''' </summary>
    <LispFunction("dstp_getfonts")>
    Public Shared Function dstp_getfonts(ByVal ArgBuf As ResultBuffer) As ResultBuffer

        'Get the available fonts
        'Argument(s): 1. None
        'Returns:
        '   1. List (as string list) - List of fonts available

        'Define return buffer
        Dim RtnVal As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer

        'Process available fonts
        For Each FntFam As System.Drawing.FontFamily In System.Drawing.FontFamily.Families
            ' Each family name becomes one entry with type code 5005, in the order System.Drawing
            ' lists the families, so the LISP side receives a plain list of names.
            RtnVal.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(5005, FntFam.Name))
        Next FntFam

        'Return values
        Return RtnVal

    End Function

    ''' <summary>
    ''' The topic is passed on without the extension. Any ".htm" in it is removed first, so callers
    ''' may include or leave out the extension.
    ''' </summary>
    <LispFunction("dstp_showhelp")>
    Public Shared Function dstp_showhelp(ByVal ArgBuf As ResultBuffer) As ResultBuffer

        'Show contextual help for the specified html file by throwing a result
        'Argument(s): 1. String - Context topic (without the .htm extension)
        'Returns:
        '   1. boolean value
        '       T = No errors
        '       Nil = Unknown

        'Get input argument(s)
        Dim DsInp As Array = ArgBuf.AsArray
        Dim TypVal As TypedValue = CType(DsInp.GetValue(0), TypedValue)
        Dim StrCon As String = TypVal.Value.ToString
        ' Replace removes every ".htm" in the string, not just a trailing one. "layers.htm" and
        ' "layers" therefore both become "layers".
        StrCon = StrCon.Replace(".htm", "")

        'Process request
        ShowHelp(ActEdt, StrCon)

        'Return value
        Return New ResultBuffer(New Autodesk.AutoCAD.DatabaseServices.TypedValue(5021, True))

    End Function

    ''' <summary>
    ''' Opens the program's text editor dialog on the string from LISP and returns the edited
    ''' string.
    ''' </summary>
    <LispFunction("dstp_textedit")>
    Public Shared Function dstp_textedit(ByVal ArgBuf As ResultBuffer) As String

        'Launch Text Editor
        'Argument(s):
        '   1. String - Text to be modified
        'Returns:
        '   1. String - Modified text

        'Get input argument(s)
        Dim DsInp As Array = ArgBuf.AsArray
        Dim TypVal As TypedValue = CType(DsInp.GetValue(0), TypedValue)

        'Define dialog and load with current text
        Dim DiaRes As New GenTextEdit
        ' The text box is filled with the incoming text before the dialog is shown, so the user
        ' edits the existing value instead of typing it again.
        DiaRes.TxtBox.Text = TypVal.Value.ToString
        ' The text is read back after the modal dialog closes, whichever button closed it, so the
        ' caller gets the box's current contents even after a cancel.
        Application.ShowModalDialog(DiaRes)

        'Return statement
        Return DiaRes.TxtBox.Text

    End Function

#End Region

#Region "Annotation"

    ''' <summary>
    ''' Annotation commands follow the same check as the rest: nothing runs unless VersionValid()
    ''' returns True. UsePickSet lets AlignSegment see objects that were already selected when the
    ''' command started.
    ''' </summary>
    <CommandMethod("AnnAliSeg", CommandFlags.UsePickSet)>
    Public Shared Sub AnnAliSeg()
        If VersionValid() Then
            AlignSegment()
        End If
    End Sub

    ''' <summary>
    ''' Dialog commands create a new form on every run, so each run starts from a freshly
    ''' constructed dialog.
    ''' </summary>
    <CommandMethod("AnnBakMsk")>
    Public Shared Sub AnnBakMsk()
        If VersionValid() Then
            Application.ShowModalDialog(New AnnBackMask)
        End If
    End Sub

    ''' <summary>
    ''' UsePickSet makes the objects selected before the command available to ValueClip, so the user
    ''' can select first and then run the command.
    ''' </summary>
    <CommandMethod("AnnCpyClp", CommandFlags.UsePickSet)>
    Public Shared Sub AnnCpyClp()
        If VersionValid() Then
            ValueClip()
        End If
    End Sub

    <CommandMethod("AnnChgCas", CommandFlags.UsePickSet)>
    Public Shared Sub AnnChgCas()
        If VersionValid() Then
            ValueCase()
        End If
    End Sub

    <CommandMethod("AnnChgTxt")>
    Public Shared Sub AnnChgTxt()
        If VersionValid() Then
            ValueEdit()
        End If
    End Sub

    ''' <summary>
    ''' CountOccurances is called by that exact name. The command only checks the version and passes
    ''' the pre-selection on through UsePickSet.
    ''' </summary>
    <CommandMethod("AnnCntOcc", CommandFlags.UsePickSet)>
    Public Shared Sub AnnCntOcc()
        If VersionValid() Then
            CountOccurances()
        End If
    End Sub

    <CommandMethod("AnnCntWrd", CommandFlags.UsePickSet)>
    Public Shared Sub AnnCntWrd()
        If VersionValid() Then
            CountWords()
        End If
    End Sub

    <CommandMethod("AnnEdtMul")>
    Public Shared Sub AnnEdtMul()
        If VersionValid() Then
            Application.ShowModalDialog(New AnnEditMulti)
        End If
    End Sub

    ''' <summary>
    ''' FindWithLine also accepts a pre-selection through UsePickSet, like the other Ann commands
    ''' that carry the flag.
    ''' </summary>
    <CommandMethod("AnnFndLin", CommandFlags.UsePickSet)>
    Public Shared Sub AnnFndLin()
        If VersionValid() Then
            FindWithLine()
        End If
    End Sub

    <CommandMethod("AnnFndRep")>
    Public Shared Sub AnnFndRep()
        If VersionValid() Then
            Application.ShowModalDialog(New AnnFindReplace)
        End If
    End Sub

    <CommandMethod("AnnGenNot")>
    Public Shared Sub AnnGenNot()
        If VersionValid() Then
            Application.ShowModalDialog(New AnnGenNotes)
        End If
    End Sub

    ''' <summary>
    ''' HandleCopy and the HandlePaste used by AnnHndPst are separate routines. This command only
    ''' checks the version before calling the first one.
    ''' </summary>
    <CommandMethod("AnnHndCpy")>
    Public Shared Sub AnnHndCpy()
        If VersionValid() Then
            HandleCopy()
        End If
    End Sub

    <CommandMethod("AnnHndPst")>
    Public Shared Sub AnnHndPst()
        If VersionValid() Then
            HandlePaste()
        End If
    End Sub

    <CommandMethod("AnnIncCpy")>
    Public Shared Sub AnnIncCpy()
        If VersionValid() Then
            IncrementCopy()
        End If
    End Sub

    <CommandMethod("AnnIncFil")>
    Public Shared Sub AnnIncFil()
        If VersionValid() Then
            Application.ShowModalDialog(New AnnIncrFill)
        End If
    End Sub

#Region " Key Notes "

    ''' <summary>
    ''' The palette set is built only on the first run. Its fixed Guid lets AutoCAD recognise the
    ''' same palette set in later sessions and keep its placement.
    ''' </summary>
    <CommandMethod("AnnKeyNot")>
    Public Shared Sub AnnKeyNot()
        If VersionValid() Then
            If KeyNot Is Nothing Then
                KeyNot = New PaletteSet("AnnKeyNot", New Guid("F244E4F4-A630-41C0-867E-7E6999DBEE59"))
                Dim myControl As New AnnKeyNotes
                KeyNot.Add("AnnKeyNot", myControl)
                ' A minimum size of 200 by 500 stops the user shrinking the key notes palette
                ' below that size.
                KeyNot.MinimumSize = New Size(200, 500)
                ' KeepFocus True keeps keyboard focus on the palette after the user interacts with
                ' it, instead of handing focus back to the drawing.
                KeyNot.KeepFocus = True
            End If
            KeyNot.Visible = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The numeric Ann commands (Cnv, Dec, Eva, Fac) each call their own routine and all accept a
    ''' pre-selection through UsePickSet.
    ''' </summary>
    <CommandMethod("AnnNumCnv", CommandFlags.UsePickSet)>
    Public Shared Sub AnnNumCnv()
        If VersionValid() Then
            NumericConv()
        End If
    End Sub

    <CommandMethod("AnnNumDec", CommandFlags.UsePickSet)>
    Public Shared Sub AnnNumDec()
        If VersionValid() Then
            NumericDec()
        End If
    End Sub

    <CommandMethod("AnnNumEva", CommandFlags.UsePickSet)>
    Public Shared Sub AnnNumEva()
        If VersionValid() Then
            NumericEval()
        End If
    End Sub

    <CommandMethod("AnnNumFac", CommandFlags.UsePickSet)>
    Public Shared Sub AnnNumFac()
        If VersionValid() Then
            NumericFactor()
        End If
    End Sub

    <CommandMethod("AnnNumWrd")>
    Public Shared Sub AnnNumWrd()
        If VersionValid() Then
            Application.ShowModalDialog(New AnnNumWords)
        End If
    End Sub

    <CommandMethod("AnnPreSuf")>
    Public Shared Sub AnnPreSuf()
        If VersionValid() Then
            ValuePreSuf()
        End If
    End Sub

    <CommandMethod("AnnRedAlo")>
    Public Shared Sub AnnRedAlo()
        If VersionValid() Then
            ReadAloud()
        End If
    End Sub

    ''' <summary>
    ''' RotateAtIns receives any pre-selected objects through UsePickSet. Without a pre-selection,
    ''' selecting is left to the routine.
    ''' </summary>
    <CommandMethod("AnnRotIns", CommandFlags.UsePickSet)>
    Public Shared Sub AnnRotIns()
        If VersionValid() Then
            RotateAtIns()
        End If
    End Sub

    <CommandMethod("AnnSurAdd")>
    Public Shared Sub AnnSurAdd()
        If VersionValid() Then
            Application.ShowModalDialog(New AnnSurround)
        End If
    End Sub

    <CommandMethod("AnnStyDis", CommandFlags.UsePickSet)>
    Public Shared Sub AnnStyDis()
        If VersionValid() Then
            StyleDisEmbed()
        End If
    End Sub

    <CommandMethod("AnnStyLer")>
    Public Shared Sub AnnStyLer()
        If VersionValid() Then
            Application.ShowModalDialog(New AnnLeroyStyle)
        End If
    End Sub

    <CommandMethod("AnnStyMrg")>
    Public Shared Sub AnnStyMrg()
        If VersionValid() Then
            Application.ShowModalDialog(New AnnStyleMerge)
        End If
    End Sub

    <CommandMethod("AnnEncTxt")>
    Public Shared Sub AnnEncTxt()
        If VersionValid() Then
            Application.ShowModalDialog(New AnnEncrypt)
        End If
    End Sub

    <CommandMethod("AnnStrCod")>
    Public Shared Sub AnnStrCod()
        If VersionValid() Then
            Application.ShowModalDialog(New AnnStripCodes)
        End If
    End Sub

    ''' <summary>
    ''' SetMinSize, like the other UsePickSet commands, can work on a selection made before the
    ''' command was typed.
    ''' </summary>
    <CommandMethod("AnnMinSiz", CommandFlags.UsePickSet)>
    Public Shared Sub AnnMinSiz()
        If VersionValid() Then
            SetMinSize()
        End If
    End Sub

#End Region

#Region "Dimensions"

    ''' <summary>
    ''' Dimension commands use the same pattern: a version check, then either a routine or a new
    ''' modal dialog.
    ''' </summary>
    <CommandMethod("DimObjJoi")>
    Public Shared Sub DimObjJoi()
        If VersionValid() Then
            JoinTwoDims()
        End If
    End Sub

    <CommandMethod("DimOvrAdd")>
    Public Shared Sub DimOvrAdd()
        If VersionValid() Then
            Application.ShowModalDialog(New DimOverride)
        End If
    End Sub

    <CommandMethod("DimOvrFlg")>
    Public Shared Sub DimOvrFlg()
        If VersionValid() Then
            FlagOverride()
        End If
    End Sub

    <CommandMethod("DimStyRep")>
    Public Shared Sub DimStyRep()
        If VersionValid() Then
            Application.ShowModalDialog(New DimReport)
        End If
    End Sub

#End Region

#Region "Fields"

    <CommandMethod("AnnFldAdd")>
    Public Shared Sub AnnFldAdd()
        If VersionValid() Then
            Application.ShowModalDialog(New FldLabelObj)
        End If
    End Sub

    <CommandMethod("AnnFldCom")>
    Public Shared Sub AnnFldCom()
        If VersionValid() Then
            Combine()
        End If
    End Sub

#Region " Field Quick Custom "

    ''' <summary>
    ''' This uses the same lazy palette pattern as AnnKeyNot, but KeepFocus is left at its default,
    ''' so focus returns to the drawing after using the palette.
    ''' </summary>
    <CommandMethod("AnnFldCus")>
    Public Shared Sub AnnFldCus()
        If VersionValid() Then
            If FldCus Is Nothing Then
                FldCus = New PaletteSet("AnnFldCus", New Guid("93AEEA67-E78E-4DD7-BB14-F0F98EC02F14"))
                Dim myControl As New FldQuickCustom
                FldCus.Add("AnnFldCus", myControl)
                FldCus.MinimumSize = New Size(150, 200)
            End If
            FldCus.Visible = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The field commands below call routines such as StripAll, FindLink and UpdateAll by their
    ''' unqualified names, and nothing else in the program shares those names.
    ''' </summary>
    <CommandMethod("AnnFldDel")>
    Public Shared Sub AnnFldDel()
        If VersionValid() Then
            StripAll()
        End If
    End Sub

    <CommandMethod("AnnFldEdt")>
    Public Shared Sub AnnFldEdt()
        If VersionValid() Then
            Application.ShowModalDialog(New FldEditor)
        End If
    End Sub

    <CommandMethod("AnnFldFnd")>
    Public Shared Sub AnnFldFnd()
        If VersionValid() Then
            FindLink()
        End If
    End Sub


    <CommandMethod("AnnFldMtx")>
    Public Shared Sub AnnFldMtx()
        If VersionValid() Then
            TableMtext()
        End If
    End Sub

    <CommandMethod("AnnFldUpd")>
    Public Shared Sub AnnFldUpd()
        If VersionValid() Then
            UpdateAll()
        End If
    End Sub

    ''' <summary>
    ''' ValueCopy is the only field command that reads a pre-selection through UsePickSet.
    ''' </summary>
    <CommandMethod("AnnValCpy", CommandFlags.UsePickSet)>
    Public Shared Sub AnnValCpy()
        If VersionValid() Then
            ValueCopy()
        End If
    End Sub

    <CommandMethod("AnnValSwp")>
    Public Shared Sub AnnValSwp()
        If VersionValid() Then
            ValueSwap()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The Mtx commands that follow are plain wrappers. Only the version check stands between the
    ''' command and its routine.
    ''' </summary>
    <CommandMethod("MtxModCmd")>
    Public Shared Sub MtxModCmd()
        If VersionValid() Then
            Modify()
        End If
    End Sub

    <CommandMethod("MtxJoiLin")>
    Public Shared Sub MtxJoiLin()
        If VersionValid() Then
            JoinLines()
        End If
    End Sub

    <CommandMethod("MtxMulFmt")>
    Public Shared Sub MtxMulFmt()
        If VersionValid() Then
            MultiFormat()
        End If
    End Sub

    <CommandMethod("MtxMulMsk")>
    Public Shared Sub MtxMulMsk()
        If VersionValid() Then
            MultiMask()
        End If
    End Sub

#Region "Extract"

    <CommandMethod("MtxExtChg")>
    Public Shared Sub MtxExtChg()
        If VersionValid() Then
            ExtChange()
        End If
    End Sub

    <CommandMethod("MtxExtPlc")>
    Public Shared Sub MtxExtPlc()
        If VersionValid() Then
            ExtPlace()
        End If
    End Sub

    <CommandMethod("MtxExtLnk")>
    Public Shared Sub MtxExtLnk()
        If VersionValid() Then
            ExtLink()
        End If
    End Sub

    <CommandMethod("MtxExtRem")>
    Public Shared Sub MtxExtRem()
        If VersionValid() Then
            ExtRemove()
        End If
    End Sub

    <CommandMethod("MtxExtRep")>
    Public Shared Sub MtxExtRep()
        If VersionValid() Then
            ExtReplace()
        End If
    End Sub

    <CommandMethod("MtxExtUpd")>
    Public Shared Sub MtxExtUpd()
        If VersionValid() Then
            ExtUpdSel()
        End If
    End Sub

#End Region

#Region "Attribute"

    ''' <summary>
    ''' The attribute commands mix routines and dialogs. Only BlkAttElv and BlkAttSet take a
    ''' pre-selection through UsePickSet.
    ''' </summary>
    <CommandMethod("BlkAttAcq")>
    Public Shared Sub BlkAttAcq()
        If VersionValid() Then
            AttrAcquire()
        End If
    End Sub

    <CommandMethod("BlkAttElv", CommandFlags.UsePickSet)>
    Public Shared Sub BlkAttElv()
        If VersionValid() Then
            AttrElevate()
        End If
    End Sub

    ''' <summary>
    ''' AttEva is created once with a minimum size of 275 by 75. Later runs only make the existing
    ''' palette visible again.
    ''' </summary>
    <CommandMethod("BlkAttEva")>
    Public Shared Sub BlkAttEva()
        If VersionValid() Then
            If AttEva Is Nothing Then
                AttEva = New PaletteSet("BlkAttEva", New Guid("04754E43-85A2-4e7e-A6B8-F51A4097A1D7"))
                Dim myControl As New AttEvaluation
                AttEva.Add("BlkAttEva", myControl)
                AttEva.MinimumSize = New Size(275, 75)
            End If
            AttEva.Visible = True
        End If
    End Sub

    <CommandMethod("BlkAttGrd")>
    Public Shared Sub BlkAttGrd()
        If VersionValid() Then
            Application.ShowModalDialog(New AttGridEdit)
        End If
    End Sub

    <CommandMethod("BlkAttQui")>
    Public Shared Sub BlkAttQui()
        If VersionValid() Then
            AttrQuick()
        End If
    End Sub

    <CommandMethod("BlkAttMov")>
    Public Shared Sub BlkAttMov()
        If VersionValid() Then
            AttrMove()
        End If
    End Sub

    <CommandMethod("BlkAttMul")>
    Public Shared Sub BlkAttMul()
        If VersionValid() Then
            Application.ShowModalDialog(New AttMultiline)
        End If
    End Sub

    <CommandMethod("BlkAttOrd")>
    Public Shared Sub BlkAttOrd()
        If VersionValid() Then
            Application.ShowModalDialog(New AttOrder)
        End If
    End Sub

    <CommandMethod("BlkAttPop")>
    Public Shared Sub BlkAttPop()
        If VersionValid() Then
            Application.ShowModalDialog(New AttPopulate)
        End If
    End Sub

    ''' <summary>
    ''' AttrSetCmd can use objects selected before the command was typed.
    ''' </summary>
    <CommandMethod("BlkAttSet", CommandFlags.UsePickSet)>
    Public Shared Sub BlkAttSet()
        If VersionValid() Then
            AttrSetCmd()
        End If
    End Sub

#End Region

#Region "Blocks"

    ''' <summary>
    ''' BreatAtPoint is called by that exact name and is a different routine from the BreakAtPoint
    ''' used by ObjBrkPnt.
    ''' </summary>
    <CommandMethod("BlkBrkIns", CommandFlags.UsePickSet)>
    Public Shared Sub BlkBrkIns()
        If VersionValid() Then
            BreatAtPoint()
        End If
    End Sub

    <CommandMethod("BlkCntIns")>
    Public Shared Sub BlkCntIns()
        If VersionValid() Then
            CountInserts()
        End If
    End Sub

    ''' <summary>
    ''' Here the selection is made before the dialog opens. The filter on DXF code 0 (Start) keeps
    ''' only INSERT entities, so only block references can be picked.
    ''' </summary>
    <CommandMethod("BlkDatExp")>
    Public Shared Sub BlkDatExp()
        If VersionValid() Then
            Dim Fltrs As New List(Of TypedValue) From {
                New TypedValue(CInt(DxfCode.Start), "INSERT")
            }
            Dim Fltr As SelectionFilter = New SelectionFilter(Fltrs.ToArray)
            Dim Sset = ActEdt.GetSelection(Fltr)
            ' Only an OK selection opens BlkDataExport. If the user cancels or selects nothing, no
            ' dialog appears and AppOidLst keeps its previous contents.
            If Sset.Status = PromptStatus.OK Then
                ' The selected ids are copied into the shared AppOidLst before the dialog is
                ' created, so the list already holds them when BlkDataExport starts.
                AppOidLst = New List(Of DatabaseServices.ObjectId)(Sset.Value.GetObjectIds)
                Application.ShowModalDialog(New BlkDataExport)
            End If
        End If
    End Sub

    ''' <summary>
    ''' DataImport is qualified with BlkCmdUtils, matching the other block helper calls that share a
    ''' name with routines in other modules.
    ''' </summary>
    <CommandMethod("BlkDatImp")>
    Public Shared Sub BlkDatImp()
        If VersionValid() Then
            BlkCmdUtils.DataImport()
        End If
    End Sub

    <CommandMethod("BlkDatMgr")>
    Public Shared Sub BlkDatMgr()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkDataLinkMgr)
        End If
    End Sub

    <CommandMethod("BlkDatUbl")>
    Public Shared Sub BlkDatUbl()
        If VersionValid() Then
            UpdateAllBlocks()
        End If
    End Sub

    <CommandMethod("BlkDatUda")>
    Public Shared Sub BlkDatUda()
        If VersionValid() Then
            UpdateDataSource()
        End If
    End Sub

    <CommandMethod("BlkDefMgr")>
    Public Shared Sub BlkDefMgr()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkDefManager)
        End If
    End Sub

    <CommandMethod("BlkDynSta")>
    Public Shared Sub BlkDynSta()
        If VersionValid() Then
            BlkCmdUtils.DynToStatic()
        End If
    End Sub

    <CommandMethod("BlkExpMin")>
    Public Shared Sub BlkExpMin()
        If VersionValid() Then
            BlkCmdUtils.Minsert()
        End If
    End Sub

    <CommandMethod("BlkInqRev")>
    Public Shared Sub BlkInqRev()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkReview)
        End If
    End Sub

    <CommandMethod("BlkInsInc")>
    Public Shared Sub BlkInsInc()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkInsertIncr)
        End If
    End Sub

    <CommandMethod("BlkInsObj")>
    Public Shared Sub BlkInsObj()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkInsertOnObj)
        End If
    End Sub

    <CommandMethod("BlkInsMul")>
    Public Shared Sub BlkInsMul()
        If VersionValid() Then
            InsertMulti()
        End If
    End Sub

    <CommandMethod("BlkInsPlc")>
    Public Shared Sub BlkInsPlc()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkPlace)
        End If
    End Sub

    ''' <summary>
    ''' Using disposes the BlkPoints dialog when the command ends. The block name comes from the
    ''' shared DiaRes, not from the dialog object dia_res.
    ''' </summary>
    <CommandMethod("BlkInsPts")>
    Public Shared Sub BlkInsPts()
        If VersionValid() Then
            Using dia_res As New BlkPoints
                ' AndAlso means DiaRes is only checked after the dialog returned OK. Both
                ' conditions must hold before anything is queued.
                If Application.ShowModalDialog(dia_res) = DialogResult.OK AndAlso IsValid(DiaRes) = True Then
                    ' TILEMODE 1 means model space is current, where the scale is 1.0. In a paper
                    ' space layout, 0.1 is used instead.
                    Dim XrfSca As String = IIf(CInt(Application.GetSystemVariable("TILEMODE")) = 1, "1.0", "0.1")
                    Dim XrfBlk As String = My.Application.Info.DirectoryPath & "\Data\" & DiaRes & ".dwg"
                    ' The underscore and hyphen select the English command-line form of INSERT,
                    ' and each vbCr answers one prompt: the drawing path, the Scale option, then
                    ' the scale. The insertion point and the remaining prompts are left to the
                    ' user.
                    Dim XrfIns As String = "_-Insert" & vbCr & XrfBlk & vbCr & "_S" & vbCr & XrfSca & vbCr
                    ' AppActivate brings the window whose title Caption(ActEdt) returns to the
                    ' front, so the queued input goes to AutoCAD once the dialog has closed.
                    AppActivate(Caption(ActEdt))
                    ' SendStringToExecute queues the text to run after this command finishes, with
                    ' activate False, wrapUpInactiveDoc True and echo True. INSERT therefore
                    ' starts in the same document once this command has returned.
                    Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(XrfIns, False, True, True)
                End If
            End Using
        End If
    End Sub

    <CommandMethod("BlkInsSng")>
    Public Shared Sub BlkInsSng()
        If VersionValid() Then
            InsertSingle()
        End If
    End Sub

    <CommandMethod("BlkLayAtt")>
    Public Shared Sub BlkLayAtt()
        If VersionValid() Then
            LayerByAttr()
        End If
    End Sub

    <CommandMethod("BlkLegGen")>
    Public Shared Sub BlkLegGen()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkLegend)
        End If
    End Sub

    ''' <summary>
    ''' MakeAnonymous can take objects selected before the command was typed.
    ''' </summary>
    <CommandMethod("BlkMakAno", CommandFlags.UsePickSet)>
    Public Shared Sub BlkMakAno()
        If VersionValid() Then
            MakeAnonymous()
        End If
    End Sub

    <CommandMethod("BlkMulDet")>
    Public Shared Sub BlkMulDet()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkDetach)
        End If
    End Sub

    <CommandMethod("BlkMulWrt")>
    Public Shared Sub BlkMulWrt()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkMultiWrite)
        End If
    End Sub

    <CommandMethod("BlkNesLst")>
    Public Shared Sub BlkNesLst()
        If VersionValid() Then
            NestedList()
        End If
    End Sub

    <CommandMethod("BlkRedQui")>
    Public Shared Sub BlkRedQui()
        If VersionValid() Then
            Redefine()
        End If
    End Sub

    <CommandMethod("BlkRedPro")>
    Public Shared Sub BlkRedPro()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkRedefine)
        End If
    End Sub

    <CommandMethod("BlkRepIns")>
    Public Shared Sub BlkRepIns()
        If VersionValid() Then
            Replacement()
        End If
    End Sub

    <CommandMethod("BlkSclCpy")>
    Public Shared Sub BlkSclCpy()
        If VersionValid() Then
            ScaleCopy()
        End If
    End Sub

    <CommandMethod("BlkSelAtt")>
    Public Shared Sub BlkSelAtt()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkSelectAtt)
        End If
    End Sub

    ''' <summary>
    ''' Scale is qualified with BlkCmdUtils because PathCmdUtils also has a Scale, which PthSclOpt
    ''' calls. An unqualified call would be ambiguous.
    ''' </summary>
    <CommandMethod("BlkSclIns")>
    Public Shared Sub BlkSclIns()
        If VersionValid() Then
            BlkCmdUtils.Scale()
        End If
    End Sub

    ''' <summary>
    ''' Same queued INSERT as BlkInsPts, but with a fixed drawing under Data and no check that the
    ''' file exists. The scale is always 1.0, whichever space is current.
    ''' </summary>
    <CommandMethod("BlkStpIns")>
    Public Shared Sub BlkStpIns()
        If VersionValid() Then
            Dim StpPth As String = My.Application.Info.DirectoryPath & "\Data\InfoBlok.dwg"
            ' The space between _S and 1.0 acts as Enter on the command line, so "_S 1.0" picks
            ' the Scale option and answers it in one piece.
            Dim StpCmd As String = "_-Insert" & vbCr & StpPth & vbCr & "_S 1.0" & vbCr
            Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(StpCmd, False, True, True)
        End If
    End Sub

    <CommandMethod("BlkSumRep")>
    Public Shared Sub BlkSumRep()
        If VersionValid() Then
            Application.ShowModalDialog(New BlkSumReport)
        End If
    End Sub

    <CommandMethod("BlkUpdIns")>
    Public Shared Sub BlkUpdIns()
        If VersionValid() Then
            ReInsert()
        End If
    End Sub

    <CommandMethod("BlkVisStd")>
    Public Shared Sub BlkVisStd()
        If VersionValid() Then
            DynVisToStd()
        End If
    End Sub

#End Region

#Region "Conversion"

    ''' <summary>
    ''' The conversion commands wrap one routine each. Only the solid conversions pass an argument.
    ''' </summary>
    <CommandMethod("CnvLeaMle")>
    Public Shared Sub CnvLeaMle()
        If VersionValid() Then
            LeaderToMleader()
        End If
    End Sub

    <CommandMethod("CnvLinLea")>
    Public Shared Sub CnvLinLea()
        If VersionValid() Then
            LinearToLeader()
        End If
    End Sub

    <CommandMethod("CnvRegPln")>
    Public Shared Sub CnvRegPln()
        If VersionValid() Then
            RegionToPoly()
        End If
    End Sub

    ''' <summary>
    ''' SolidToOther serves two commands and takes code 2 here. CnvSolPln passes code 1.
    ''' </summary>
    <CommandMethod("CnvSolFac")>
    Public Shared Sub CnvSolFac()
        If VersionValid() Then
            SolidToOther(2)
        End If
    End Sub

    ''' <summary>
    ''' Code 1 selects the other SolidToOther branch, separate from the one used by CnvSolFac.
    ''' </summary>
    <CommandMethod("CnvSolPln")>
    Public Shared Sub CnvSolPln()
        If VersionValid() Then
            SolidToOther(1)
        End If
    End Sub

    <CommandMethod("CnvTxtAmu")>
    Public Shared Sub CnvTxtAmu()
        If VersionValid() Then
            TextToAttMulti()
        End If
    End Sub

    <CommandMethod("CnvTxtDef")>
    Public Shared Sub CnvTxtDef()
        If VersionValid() Then
            TextToAttDef()
        End If
    End Sub

    <CommandMethod("CnvTxtLea")>
    Public Shared Sub CnvTxtLea()
        If VersionValid() Then
            TextToLeader()
        End If
    End Sub

    <CommandMethod("CnvTxtMmu")>
    Public Shared Sub CnvTxtMmu()
        If VersionValid() Then
            TextToMtextMulti()
        End If
    End Sub

    <CommandMethod("CnvTxtMtx")>
    Public Shared Sub CnvTxtMtx()
        If VersionValid() Then
            TextToMtextSingle()
        End If
    End Sub

#End Region

#Region "Drawing"

    <CommandMethod("DrwArcCmp")>
    Public Shared Sub DrwArcCmp()
        If VersionValid() Then
            Complement()
        End If
    End Sub

    <CommandMethod("DrwBezSpl")>
    Public Shared Sub DrwBezSpl()
        If VersionValid() Then
            BezierSpline()
        End If
    End Sub

    ''' <summary>
    ''' BoundBox and BoundCenter both read a pre-selection through UsePickSet.
    ''' </summary>
    <CommandMethod("DrwBndBox", CommandFlags.UsePickSet)>
    Public Shared Sub DrwBndBox()
        If VersionValid() Then
            BoundBox()
        End If
    End Sub

    <CommandMethod("DrwBndCpt", CommandFlags.UsePickSet)>
    Public Shared Sub DrwBndCpt()
        If VersionValid() Then
            BoundCenter()
        End If
    End Sub

    <CommandMethod("DrwConCir")>
    Public Shared Sub DrwConCir()
        If VersionValid() Then
            Concentric()
        End If
    End Sub

    <CommandMethod("DrwGrdGen")>
    Public Shared Sub DrwGrdGen()
        If VersionValid() Then
            Application.ShowModalDialog(New DrawGridGen)
        End If
    End Sub

    ''' <summary>
    ''' LabelDirDis serves both of these label commands and is told which one by the letter passed:
    ''' "A" here and "B" for DrwLabBds.
    ''' </summary>
    <CommandMethod("DrwLabAzd")>
    Public Shared Sub DrwLabAzd()
        If VersionValid() Then
            LabelDirDis("A")
        End If
    End Sub

    ''' <summary>
    ''' The letter "B" selects the second LabelDirDis variant. Both label commands share the same
    ''' routine.
    ''' </summary>
    <CommandMethod("DrwLabBds")>
    Public Shared Sub DrwLabBds()
        If VersionValid() Then
            LabelDirDis("B")
        End If
    End Sub

    <CommandMethod("DrwLabCrd")>
    Public Shared Sub DrwLabCrd()
        If VersionValid() Then
            LabelCoord()
        End If
    End Sub

    <CommandMethod("DrwLabDis")>
    Public Shared Sub DrwLabDis()
        If VersionValid() Then
            LabelDistance()
        End If
    End Sub

    <CommandMethod("DrwLabDso", CommandFlags.UsePickSet)>
    Public Shared Sub DrwLabDso()
        If VersionValid() Then
            LabelDisOff()
        End If
    End Sub

    <CommandMethod("DrwLabDsp", CommandFlags.UsePickSet)>
    Public Shared Sub DrwLabDsp()
        If VersionValid() Then
            LabelDisObj()
        End If
    End Sub

    <CommandMethod("DrwLabPrp")>
    Public Shared Sub DrwLabPrp()
        If VersionValid() Then
            LabelProperties()
        End If
    End Sub

    <CommandMethod("DrwLabXyz")>
    Public Shared Sub DrwLabXyz()
        If VersionValid() Then
            CoordLabel()
        End If
    End Sub

    <CommandMethod("DrwLeaBas")>
    Public Shared Sub DrwLeaBas()
        If VersionValid() Then
            LeaderBasic()
        End If
    End Sub

    <CommandMethod("DrwLeaCrd")>
    Public Shared Sub DrwLeaCrd()
        If VersionValid() Then
            LeaderCoordAdd()
        End If
    End Sub

    <CommandMethod("DrwLeaDis")>
    Public Shared Sub DrwLeaDis()
        If VersionValid() Then
            LeaderDist()
        End If
    End Sub

    <CommandMethod("DrwLeaSpl")>
    Public Shared Sub DrwLeaSpl()
        If VersionValid() Then
            LeaderSplined()
        End If
    End Sub

    <CommandMethod("DrwLeaCru", CommandFlags.UsePickSet)>
    Public Shared Sub DrwLeaCru()
        If VersionValid() Then
            LeaderCoordUpd()
        End If
    End Sub

    <CommandMethod("DrwLeaTxt")>
    Public Shared Sub DrwLeaTxt()
        If VersionValid() Then
            LeaderText()
        End If
    End Sub

    <CommandMethod("DrwLinFra")>
    Public Shared Sub DrwLinFra()
        If VersionValid() Then
            Fractional()
        End If
    End Sub

    <CommandMethod("DrwLinJmp")>
    Public Shared Sub DrwLinJmp()
        If VersionValid() Then
            LineJump()
        End If
    End Sub

    <CommandMethod("DrwMskInt")>
    Public Shared Sub DrwMskInt()
        If VersionValid() Then
            MaskInterior()
        End If
    End Sub

    ''' <summary>
    ''' The routine called here is named Buffer, which is different from HatBufOfs's BufferOffset.
    ''' </summary>
    <CommandMethod("DrwNetBuf", CommandFlags.UsePickSet)>
    Public Shared Sub DrwNetBuf()
        If VersionValid() Then
            Buffer()
        End If
    End Sub

    <CommandMethod("DrwPlnTrv")>
    Public Shared Sub DrwPlnTrv()
        If VersionValid() Then
            Traverse()
        End If
    End Sub

    <CommandMethod("DrwShaRec")>
    Public Shared Sub DrwShaRec()
        If VersionValid() Then
            ShadowRectangle()
        End If
    End Sub

    <CommandMethod("DrwPntPer")>
    Public Shared Sub DrwPntPer()
        If VersionValid() Then
            PointsAtPerc()
        End If
    End Sub

    <CommandMethod("DrwTxtOut")>
    Public Shared Sub DrwTxtOut()
        If VersionValid() Then
            Application.ShowModalDialog(New DrawTextOutline)
        End If
    End Sub

    <CommandMethod("DrwWrpPts")>
    Public Shared Sub DrwWrpPts()
        If VersionValid() Then
            ShrinkPoints()
        End If
    End Sub

#End Region

#Region "Displays"

    ''' <summary>
    ''' The set is titled DisFltDwg but its one control is added under the key "DwgStr". The minimum
    ''' size of 200 by 25 allows a thin strip.
    ''' </summary>
    <CommandMethod("DisFltDwg")>
    Public Shared Sub DisFltDwg()
        If VersionValid() Then
            If DwgStr Is Nothing Then
                DwgStr = New PaletteSet("DisFltDwg", New Guid("64E3A05C-2F3B-44a3-8A80-78F2EB5EE6C8"))
                Dim myControl As New DisFltDwgStrip
                DwgStr.Add("DwgStr", myControl)
                DwgStr.MinimumSize = New Size(200, 25)
            End If
            DwgStr.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The floating display palettes below all follow the same rule: create once with a fixed Guid
    ''' and minimum size, then only set Visible on later runs.
    ''' </summary>
    <CommandMethod("DisFltKey")>
    Public Shared Sub DisFltKey()
        If VersionValid() Then
            If KeyPal Is Nothing Then
                KeyPal = New PaletteSet("DisFltKey", New Guid("F207903A-65E7-4e43-BEAF-1AA93E2DC33F"))
                Dim myControl As New DisFltKeyboard
                KeyPal.Add("Keyboard", myControl)
                KeyPal.MinimumSize = New Size(415, 105)
            End If
            KeyPal.Visible = True
        End If
    End Sub

    <CommandMethod("DisFltNum")>
    Public Shared Sub DisFltNum()
        If VersionValid() Then
            If NumPal Is Nothing Then
                NumPal = New PaletteSet("DisFltNum", New Guid("76DDEC3B-2D5B-44d1-A82B-25E62ADE542C"))
                Dim myControl As New DisFltNumPad
                NumPal.Add("NumPad", myControl)
                NumPal.MinimumSize = New Size(130, 105)
            End If
            NumPal.Visible = True
        End If
    End Sub

    <CommandMethod("DisFltOsn")>
    Public Shared Sub DisFltOsn()
        If VersionValid() Then
            If OsnPal Is Nothing Then
                OsnPal = New PaletteSet("DisFltOsn", New Guid("5A9B7A7A-E9CF-4362-8009-7068445524FA"))
                Dim myControl As New DisFltOsnaps
                OsnPal.Add("Osnaps", myControl)
                OsnPal.MinimumSize = New Size(155, 430)
            End If
            OsnPal.Visible = True
        End If
    End Sub

    <CommandMethod("DisFltPik")>
    Public Shared Sub DisFltPik()
        If VersionValid() Then
            If PikPal Is Nothing Then
                PikPal = New PaletteSet("DisFltPik", New Guid("89A67B90-6B17-47e0-A5D6-4E434588B5B6"))
                Dim myControl As New DisFltPickList
                PikPal.Add("Picklist", myControl)
                PikPal.MinimumSize = New Size(100, 175)
            End If
            PikPal.Visible = True
        End If
    End Sub

    <CommandMethod("DisFltRel")>
    Public Shared Sub DisFltRel()
        If VersionValid() Then
            If RelPal Is Nothing Then
                RelPal = New PaletteSet("DisFltRel", New Guid("E1A4A899-E189-401e-A249-FC5B8CF9D1B9"))
                Dim myControl As New DisFltRelative
                RelPal.Add("Relative", myControl)
                RelPal.MinimumSize = New Size(75, 185)
            End If
            RelPal.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' LaySta allows the smallest palette of this group, 75 by 25.
    ''' </summary>
    <CommandMethod("DisFltSta")>
    Public Shared Sub DisFltSta()
        If VersionValid() Then
            If LaySta Is Nothing Then
                LaySta = New PaletteSet("DisFltSta", New Guid("89E239A8-C792-42e9-98E6-2D155EF29B67"))
                Dim myControl As New DisFltLayerState
                LaySta.Add("LayerState", myControl)
                LaySta.MinimumSize = New Size(75, 25)
            End If
            LaySta.Visible = True
        End If
    End Sub

    <CommandMethod("DisFmtScr")>
    Public Shared Sub DisFmtScr()
        If VersionValid() Then
            Application.ShowModalDialog(New DisFormatScreen)
        End If
    End Sub

    <CommandMethod("DisOrdLay")>
    Public Shared Sub DisOrdLay()
        If VersionValid() Then
            Application.ShowModalDialog(New DisOrderByLayer)
        End If
    End Sub

    <CommandMethod("DisSpcTog")>
    Public Shared Sub DisSpcTog()
        If VersionValid() Then
            SpaceToggle()
        End If
    End Sub

    ''' <summary>
    ''' Typed as DisVueLyo, although the Sub is named DisVueLyoDia.
    ''' </summary>
    <CommandMethod("DisVueLyo")>
    Public Shared Sub DisVueLyoDia()
        If VersionValid() Then
            Application.ShowModalDialog(New DisVueSetLayout)
        End If
    End Sub

    <CommandMethod("DisVueSel")>
    Public Shared Sub DisVueSel()
        If VersionValid() Then
            ViewSelect()
        End If
    End Sub

    <CommandMethod("DisZomCmd")>
    Public Shared Sub DisZomCmd()
        If VersionValid() Then
            ZoomCommand()
        End If
    End Sub

#End Region

#Region "Drawings"

    <CommandMethod("DwgBakAll")>
    Public Shared Sub DwgBakAll()
        If VersionValid() Then
            BackupAll()
        End If
    End Sub

    <CommandMethod("DwgBakCur")>
    Public Shared Sub DwgBakCur()
        If VersionValid() Then
            BackupCur()
        End If
    End Sub

    <CommandMethod("DwgBakFol")>
    Public Shared Sub DwgBakFol()
        If VersionValid() Then
            BackupFol()
        End If
    End Sub

    ''' <summary>
    ''' FrmOpt is a shared string that DwgProcess commands set just before the dialog is
    ''' constructed. If it were not set here, the value left by the previous DwgProcess command
    ''' would still be in place.
    ''' </summary>
    <CommandMethod("DwgBlkRed")>
    Public Shared Sub DwgBlkRed()
        If VersionValid() Then
            FrmOpt = "Redefine"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

    <CommandMethod("DwgCatGen")>
    Public Shared Sub DwgCatGen()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgCatalog)
        End If
    End Sub

    ''' <summary>
    ''' DwgSaveClose is shared between two commands: FrmOpt "Close" here and "Save" in DwgSavMul.
    ''' </summary>
    <CommandMethod("DwgClsMul")>
    Public Shared Sub DwgClsMul()
        If VersionValid() Then
            FrmOpt = "Close"
            Application.ShowModalDialog(New DwgSaveClose)
        End If
    End Sub

#Region "Compare"

    <CommandMethod("DwgCmpDet")>
    Public Shared Sub DwgCmpDet()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgCompDetail)
        End If
    End Sub

    <CommandMethod("DwgColLod")>
    Public Shared Sub DwgColLod()
        If VersionValid() Then
            CollectionLoad()
        End If
    End Sub

#Region " Collection Quick Save / Load "

    <CommandMethod("DwgColQui")>
    Public Shared Sub DwgColQui()
        If VersionValid() Then
            CollectionQuickSave()
        End If
    End Sub

    <CommandMethod("DwgColSav")>
    Public Shared Sub DwgColSav()
        If VersionValid() Then
            CollectionSave()
        End If
    End Sub

    ''' <summary>
    ''' CommandFlags.Session runs the command in the application context instead of one document's
    ''' context, which routines that load or switch drawings need.
    ''' </summary>
    <CommandMethod("DwgColRel", CommandFlags.Session)>
    Public Shared Sub DwgColRel()
        If VersionValid() Then
            CollectionQuickLoad()
        End If
    End Sub

#End Region

    <CommandMethod("DwgColXrf")>
    Public Shared Sub DwgColXrf()
        If VersionValid() Then
            CollectionAttach()
        End If
    End Sub

    <CommandMethod("DwgCmpMul")>
    Public Shared Sub DwgCmpMul()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgCompMulti)
        End If
    End Sub

#End Region

#Region "Convert"

    ''' <summary>
    ''' ConvertFormat also runs with the Session flag, so it can work across documents instead of
    ''' only inside the one that started it.
    ''' </summary>
    <CommandMethod("DwgCnvFil", CommandFlags.Session)>
    Public Shared Sub DwgCnvFil()
        If VersionValid() Then
            ConvertFormat()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' "Delete" is one of the FrmOpt modes passed to the shared DwgProcess dialog.
    ''' </summary>
    <CommandMethod("DwgDelObj")>
    Public Shared Sub DwgDelObj()
        If VersionValid() Then
            FrmOpt = "Delete"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

    ''' <summary>
    ''' The conditions are checked in order: the product must be AutoCAD, its version number must be
    ''' below 20, and only then VersionValid(). The other branches only show a message box.
    ''' </summary>
    <CommandMethod("DwgEduScn")>
    Public Shared Sub DwgEduScn()
        If ProductType(ActEdt) = ProductEnum.AutoCAD Then
            ' VersionNum is compared as a plain number. At 20 and above, the scan is replaced by a
            ' message.
            If VersionNum(ActEdt) < 20 Then
                If VersionValid() Then
                    Application.ShowModalDialog(New DwgEduScan)
                End If
            Else
                MsgBox("Educational Flag Detection Removed in AutoCAD 2015+")
            End If
        Else
            MsgBox("Not Applicable [" & ProductName(ActEdt) & "]")
        End If
    End Sub

    <CommandMethod("DwgEdtMul")>
    Public Shared Sub DwgEdtMul()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgEditor)
        End If
    End Sub

#Region "Extract"

    <CommandMethod("DwgExtAtt")>
    Public Shared Sub DwgExtAtt()
        If VersionValid() Then
            FrmOpt = "Blocks"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

    <CommandMethod("DwgExtTbl")>
    Public Shared Sub DwgExtTbl()
        If VersionValid() Then
            FrmOpt = "Tables"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

    <CommandMethod("DwgExtTxt")>
    Public Shared Sub DwgExtTxt()
        If VersionValid() Then
            FrmOpt = "Extract"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

#End Region

    <CommandMethod("DwgFndRep")>
    Public Shared Sub DwgFndRep()
        If VersionValid() Then
            FrmOpt = "Replace"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

    ''' <summary>
    ''' DwgHis gets its minimum size before its control is added, unlike the other palettes. Either
    ''' way, both happen only on the first run.
    ''' </summary>
    <CommandMethod("DwgHisDia")>
    Public Shared Sub DwgHisDia()
        If VersionValid() Then
            If DwgHis Is Nothing Then
                DwgHis = New PaletteSet("DwgHisDia", New Guid("A64DDD72-8920-4487-BBE1-73A9DFAD1BA4"))
                DwgHis.MinimumSize = New Size(180, 100)
                Dim myControl As New DwgHistory
                DwgHis.Add("DwgHistory", myControl)
            End If
            DwgHis.Visible = True
        End If
    End Sub

    <CommandMethod("DwgImpFlt")>
    Public Shared Sub DwgImpFlt()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgImpFilter)
        End If
    End Sub

    <CommandMethod("DwgImpUcs")>
    Public Shared Sub DwgImpUcs()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgImpUCS)
        End If
    End Sub

    <CommandMethod("DwgImpVue")>
    Public Shared Sub DwgImpVue()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgImpView)
        End If
    End Sub

    <CommandMethod("DwgInsMul")>
    Public Shared Sub DwgInsMul()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgInsMulti)
        End If
    End Sub

    <CommandMethod("DwgLayRen")>
    Public Shared Sub DwgLayRen()
        If VersionValid() Then
            FrmOpt = "Layer"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

    <CommandMethod("DwgLaySta")>
    Public Shared Sub DwgLaySta()
        If VersionValid() Then
            FrmOpt = "States"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

    <CommandMethod("DwgOpnBak")>
    Public Shared Sub DwgOpnBak()
        If VersionValid() Then
            OpenBackup()
        End If
    End Sub

    ''' <summary>
    ''' The paths chosen in the DwgOpen dialog come back through the shared OpnCol collection, not
    ''' through a return value.
    ''' </summary>
    <CommandMethod("DwgOpnFil")>
    Public Shared Sub DwgOpnFil()
        If VersionValid() Then
            ' OpnCol is cleared first so that only the files picked in this run are opened.
            OpnCol.Clear()
            Application.ShowModalDialog(New DwgOpen)
            If OpnCol.Count > 0 Then
                Dim StrFil As String = ""
                For Each StrFil In OpnCol
                    SupExtEditor.DwgOpen(ActEdt, StrFil, False)
                Next StrFil
                ' StrFil is declared outside the loop, so after the loop it still holds the last
                ' path in OpnCol, and that drawing is the one activated.
                Activate(ActEdt, StrFil)
            End If
        End If
    End Sub

    ''' <summary>
    ''' OpenMove gets +1 here and -1 in DwgOpnPrv. Session context lets the routine change the
    ''' active drawing.
    ''' </summary>
    <CommandMethod("DwgOpnNxt", CommandFlags.Session)>
    Public Shared Sub DwgOpnNxt()
        If VersionValid() Then
            OpenMove(1)
        End If
    End Sub

    ''' <summary>
    ''' -1 moves in the opposite direction to DwgOpnNxt, using the same routine.
    ''' </summary>
    <CommandMethod("DwgOpnPrv", CommandFlags.Session)>
    Public Shared Sub DwgOpnPrv()
        If VersionValid() Then
            OpenMove(-1)
        End If
    End Sub

    ''' <summary>
    ''' The empty FrmOpt opens DwgProcess with no mode name. This also clears whatever mode the
    ''' previous DwgProcess command left.
    ''' </summary>
    <CommandMethod("DwgPrcMul")>
    Public Shared Sub DwgPrcMul()
        If VersionValid() Then
            FrmOpt = ""
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

    <CommandMethod("DwgPrpCmd")>
    Public Shared Sub DwgPrpCmd()
        If VersionValid() Then
            PropsCommand()
        End If
    End Sub

    <CommandMethod("DwgPrpCpy")>
    Public Shared Sub DwgPrpCpy()
        If VersionValid() Then
            PropsCopy()
        End If
    End Sub

    <CommandMethod("DwgPrpEdt")>
    Public Shared Sub DwgPrpEdt()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgPropsEdit)
        End If
    End Sub

    <CommandMethod("DwgPrpExp")>
    Public Shared Sub DwgPrpExp()
        If VersionValid() Then
            PropsExport()
        End If
    End Sub

    <CommandMethod("DwgPrpImp")>
    Public Shared Sub DwgPrpImp()
        If VersionValid() Then
            PropsImport()
        End If
    End Sub

    <CommandMethod("DwgPrpPst")>
    Public Shared Sub DwgPrpPst()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgPropsPaste)
        End If
    End Sub

    <CommandMethod("DwgPrpSet")>
    Public Shared Sub DwgPrpSet()
        If VersionValid() Then
            FrmOpt = "PropSet"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

#Region "Purge"

    <CommandMethod("DwgPurBak")>
    Public Shared Sub DwgPurBak()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgPurgeBak)
        End If
    End Sub

    <CommandMethod("DwgPurDwl")>
    Public Shared Sub DwgPurDwl()
        If VersionValid() Then
            PurgeLocks()
        End If
    End Sub

    <CommandMethod("DwgPurFil")>
    Public Shared Sub DwgPurFil()
        If VersionValid() Then
            FrmOpt = "Purge"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

#End Region

    <CommandMethod("DwgPusObj")>
    Public Shared Sub DwgPusObj()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgPushObjs)
        End If
    End Sub

    <CommandMethod("DwgQueImp")>
    Public Shared Sub DwgQueImp()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgQuery)
        End If
    End Sub

    <CommandMethod("DwgRecFil")>
    Public Shared Sub DwgRecFil()
        If VersionValid() Then
            Recover()
        End If
    End Sub

    <CommandMethod("DwgRenFil")>
    Public Shared Sub DwgRenFil()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgRenFiles)
        End If
    End Sub

    <CommandMethod("DwgRenLyo")>
    Public Shared Sub DwgRenLyo()
        If VersionValid() Then
            Application.ShowModalDialog(New DwgRenLayouts)
        End If
    End Sub

    <CommandMethod("DwgRenSym")>
    Public Shared Sub DwgRenSym()
        If VersionValid() Then
            FrmOpt = "Rename"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

    <CommandMethod("DwgRepRef")>
    Public Shared Sub DwgRepRef()
        If VersionValid() Then
            FrmOpt = "Repath"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

    ''' <summary>
    ''' The document count is taken before saving, so the message compares drawings saved against
    ''' drawings open.
    ''' </summary>
    <CommandMethod("DwgSavAll")>
    Public Shared Sub DwgSavAll()
        If VersionValid() Then
            Dim DrwQty As Integer = DocumentCount(ActEdt)
            Dim SavQty As Integer = SaveAll(ActEdt)
            ' The message prints both counts, for example "DS> 3 of 4 Drawing(s) Saved!" when one
            ' of four drawings was not saved.
            EchoString(ActEdt, "DS> " & SavQty.ToString & " of " & DrwQty.ToString & " Drawing(s) Saved!", True)
        End If
    End Sub

    ''' <summary>
    ''' Same DwgSaveClose dialog as DwgClsMul, with FrmOpt set to "Save".
    ''' </summary>
    <CommandMethod("DwgSavMul")>
    Public Shared Sub DwgSavMul()
        If VersionValid() Then
            FrmOpt = "Save"
            Application.ShowModalDialog(New DwgSaveClose)
        End If
    End Sub

    <CommandMethod("DwgSetVar")>
    Public Shared Sub DwgSetVar()
        If VersionValid() Then
            FrmOpt = "SetVar"
            Application.ShowModalDialog(New DwgProcess)
        End If
    End Sub

    ''' <summary>
    ''' Same OpnCol flow as DwgOpnFil, but the paths are chosen in the DwgSearch dialog. The last
    ''' one is activated after all are opened.
    ''' </summary>
    <CommandMethod("DwgSrcFil")>
    Public Shared Sub DwgSrcFil()
        If VersionValid() Then
            OpnCol.Clear()
            Application.ShowModalDialog(New DwgSearch)
            If OpnCol.Count > 0 Then
                Dim StrFil As String = ""
                For Each StrFil In OpnCol
                    SupExtEditor.DwgOpen(ActEdt, StrFil, False)
                Next StrFil
                Activate(ActEdt, StrFil)
            End If
        End If
    End Sub

#End Region

#Region "Exports"

    ''' <summary>
    ''' SvgExport can use objects selected before the command was typed.
    ''' </summary>
    <CommandMethod("ExpGraFil", CommandFlags.UsePickSet)>
    Public Shared Sub ExpGraFil()
        If VersionValid() Then
            SvgExport()
        End If
    End Sub

#End Region

#Region "Hatches"

    ''' <summary>
    ''' The hatch commands call their routines directly. Only RestoreBounds takes a pre-selection.
    ''' </summary>
    <CommandMethod("HatBufOfs")>
    Public Shared Sub HatBufOfs()
        If VersionValid() Then
            BufferOffset()
        End If
    End Sub

    <CommandMethod("HatPatGen")>
    Public Shared Sub HatPatGen()
        If VersionValid() Then
            MakePattern()
        End If
    End Sub

    <CommandMethod("HatResBnd", CommandFlags.UsePickSet)>
    Public Shared Sub HatResBnd()
        If VersionValid() Then
            RestoreBounds()
        End If
    End Sub

    ''' <summary>
    ''' SetCurrent is qualified with HatchCmdUtils because LayCmdUtils and ObjCmdUtils also define a
    ''' SetCurrent.
    ''' </summary>
    <CommandMethod("HatSetCur")>
    Public Shared Sub HatSetCur()
        If VersionValid() Then
            HatchCmdUtils.SetCurrent()
        End If
    End Sub

#End Region

#Region "Images"

    <CommandMethod("ImgAliFlt", CommandFlags.UsePickSet)>
    Public Shared Sub ImgAliFlt()
        If VersionValid() Then
            AlignFloat()
        End If
    End Sub

    <CommandMethod("ImgAppEdt")>
    Public Shared Sub ImgAppEdt()
        If VersionValid() Then
            LaunchEditor()
        End If
    End Sub

    <CommandMethod("ImgAttFil")>
    Public Shared Sub ImgAttFil()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgAttach)
        End If
    End Sub

    <CommandMethod("ImgBatPrc")>
    Public Shared Sub ImgBatPrc()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgProcessor)
        End If
    End Sub

    ''' <summary>
    ''' ImgBindSng is disposed by Using after its properties have been read. INSERT is queued only
    ''' when the dialog returns OK and sets InsBlk.
    ''' </summary>
    <CommandMethod("ImgBndBlk")>
    Public Shared Sub ImgBndBlk()
        If VersionValid() Then
            Using SngIns As New ImgBindSng
                Dim DrPrDisStat As DialogResult = Application.ShowModalDialog(SngIns)
                ' Both conditions are needed: OK alone, with InsBlk False, binds without inserting
                ' anything.
                If DrPrDisStat = DialogResult.OK AndAlso SngIns.InsBlk = True Then
                    AppActivate(Caption(ActEdt))
                    ' The block named by BlkNam is inserted at scale 1.0, and the insertion point
                    ' and rotation are left to the user.
                    Dim StrIns As String = "_-Insert" & vbCr & SngIns.BlkNam & vbCr & "_S" & vbCr & "1.0" & vbCr
                    Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(StrIns, False, True, True)
                End If
            End Using
        End If
    End Sub

    <CommandMethod("ImgBndMul")>
    Public Shared Sub ImgBndMul()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgBindMul)
        End If
    End Sub

    <CommandMethod("ImgCapIns")>
    Public Shared Sub ImgCapIns()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgCaptureIns)
        End If
    End Sub

    <CommandMethod("ImgCatGen")>
    Public Shared Sub ImgCatGen()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgCatalog)
        End If
    End Sub

    <CommandMethod("ImgClpBnd")>
    Public Shared Sub ImgClpBnd()
        If VersionValid() Then
            BoundClip()
        End If
    End Sub

#Region "Image Clipboard"

    <CommandMethod("ImgClpCpy")>
    Public Shared Sub ImgClpCpy()
        If VersionValid() Then
            ClipCopy()
        End If
    End Sub

    <CommandMethod("ImgClpPst")>
    Public Shared Sub ImgClpPst()
        If VersionValid() Then
            ClipPaste()
        End If
    End Sub

    <CommandMethod("ImgClpUpd")>
    Public Shared Sub ImgClpUpd()
        If VersionValid() Then
            ClipUpdate()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' This method is not Shared, so AutoCAD creates an AppCommands instance per document to call
    ''' it. It uses no instance state, so it behaves like the Shared commands.
    ''' </summary>
    <CommandMethod("ImgConMul", CommandFlags.UsePickSet)>
    Public Sub ImgConMul()
        If VersionValid() Then
            Consolidate()
        End If
    End Sub

    ''' <summary>
    ''' DrawObjects is also called from an instance method, like ImgConMul.
    ''' </summary>
    <CommandMethod("ImgDrwObj")>
    Public Sub ImgDrwObj()
        If VersionValid() Then
            DrawObjects()
        End If
    End Sub

    <CommandMethod("ImgEraAre", CommandFlags.UsePickSet)>
    Public Sub ImgEraAre()
        If VersionValid() Then
            ClearAreas()
        End If
    End Sub

    <CommandMethod("ImgExiEdt")>
    Public Shared Sub ImgExiEdt()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgExifEditor)
        End If
    End Sub

    ''' <summary>
    ''' Extract is qualified with ImgCmdUtils, and this command is another non-Shared instance
    ''' method.
    ''' </summary>
    <CommandMethod("ImgExtRec")>
    Public Sub ImgExtRec()
        If VersionValid() Then
            ImgCmdUtils.Extract()
        End If
    End Sub

    <CommandMethod("ImgFaxIns")>
    Public Shared Sub ImgFaxIns()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgFax)
        End If
    End Sub

    <CommandMethod("ImgFltGeo", CommandFlags.UsePickSet)>
    Public Shared Sub ImgFltGeo()
        If VersionValid() Then
            FloatGeo()
        End If
    End Sub

    <CommandMethod("ImgGenBnd")>
    Public Shared Sub ImgGenBnd()
        If VersionValid() Then
            BoundGen()
        End If
    End Sub

    <CommandMethod("ImgInfLst", CommandFlags.UsePickSet)>
    Public Shared Sub ImgInfLst()
        If VersionValid() Then
            InfoList()
        End If
    End Sub

    <CommandMethod("ImgJoiMul")>
    Public Shared Sub ImgJoiMul()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgJoin)
        End If
    End Sub

    <CommandMethod("ImgLabNam", CommandFlags.UsePickSet)>
    Public Shared Sub ImgLabNam()
        If VersionValid() Then
            InfoLabel()
        End If
    End Sub

    ''' <summary>
    ''' The image browser palette is created once with a minimum size of 100 by 100.
    ''' </summary>
    <CommandMethod("ImgLnkBro")>
    Public Shared Sub ImgLnkBro()
        If VersionValid() Then
            If ImgBro Is Nothing Then
                ImgBro = New PaletteSet("ImgLnkBro", New Guid("C97E6852-CCCF-4cfe-A290-4470E63F54A1"))
                Dim myControl As New ImgBrowse
                ImgBro.Add("ImageBrowse", myControl)
                ImgBro.MinimumSize = New Size(100, 100)
            End If
            ImgBro.Visible = True
        End If
    End Sub

    <CommandMethod("ImgLodAll")>
    Public Sub ImgLodAll()
        If VersionValid() Then
            ReloadAll()
        End If
    End Sub

    <CommandMethod("ImgMakBlk")>
    Public Sub ImgMakBlk()
        If VersionValid() Then
            Block()
        End If
    End Sub

    <CommandMethod("ImgMulPrc", CommandFlags.UsePickSet)>
    Public Sub ImgMulPrc()
        If VersionValid() Then
            Processor()
        End If
    End Sub

    ''' <summary>
    ''' Typed as ImgOcrChr, although the Sub is named RasOcrChr. It is an instance method that only
    ''' shows the ImgCharExtract dialog.
    ''' </summary>
    <CommandMethod("ImgOcrChr")>
    Public Sub RasOcrChr()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgCharExtract)
        End If
    End Sub

#Region "Image PDF"

    ''' <summary>
    ''' PdfExport can work on objects selected before the command was typed.
    ''' </summary>
    <CommandMethod("ImgPdfExp", CommandFlags.UsePickSet)>
    Public Shared Sub ImgPdfExp()
        If VersionValid() Then
            PdfExport()
        End If
    End Sub

    <CommandMethod("ImgPdfImp")>
    Public Shared Sub ImgPdfImp()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgPdfImport)
        End If
    End Sub

    <CommandMethod("ImgPdfToo")>
    Public Shared Sub ImgPdfToo()
        If VersionValid() Then
            PdfTools()
        End If
    End Sub

#End Region

    <CommandMethod("ImgPikEdt")>
    Public Shared Sub ImgPikEdt()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgEditor)
        End If
    End Sub

    <CommandMethod("ImgPurDef")>
    Public Shared Sub ImgPurDef()
        If VersionValid() Then
            PurgeByDefs()
        End If
    End Sub

#Region "Image Scale"

    ''' <summary>
    ''' The two scale commands pass any pre-selection on to their routines through UsePickSet.
    ''' </summary>
    <CommandMethod("ImgSclInd", CommandFlags.UsePickSet)>
    Public Shared Sub ImgSclInd()
        If VersionValid() Then
            ScaleIndependent()
        End If
    End Sub

    <CommandMethod("ImgSclRot", CommandFlags.UsePickSet)>
    Public Shared Sub ImgSclRot()
        If VersionValid() Then
            ScaleRotate()
        End If
    End Sub


#End Region

    <CommandMethod("ImgSplMul")>
    Public Shared Sub ImgSplMul()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgSplit)
        End If
    End Sub

    <CommandMethod("ImgVecSng")>
    Public Shared Sub ImgVecSng()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgVecSng)
        End If
    End Sub

    <CommandMethod("ImgVecMul")>
    Public Shared Sub ImgVecMul()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgVecMul)
        End If
    End Sub

    <CommandMethod("ImgVueWin")>
    Public Sub ImgVueWin()
        If VersionValid() Then
            WindowsView()
        End If
    End Sub

    <CommandMethod("ImgWldIns")>
    Public Shared Sub ImgWldIns()
        If VersionValid() Then
            WorldInsert()
        End If
    End Sub

    <CommandMethod("ImgWldFil", CommandFlags.UsePickSet)>
    Public Shared Sub ImgWldFil()
        If VersionValid() Then
            WorldMakeFile()
        End If
    End Sub

    ''' <summary>
    ''' Typed as ImgWldKey. The dstp_ prefix on the Sub name does not make it a LISP function; only
    ''' the CommandMethod attribute counts.
    ''' </summary>
    <CommandMethod("ImgWldKey")>
    Public Shared Sub dstp_ImgWldKey()
        If VersionValid() Then
            WorldMakeDwgs()
        End If
    End Sub

#End Region

#Region "Imports"

    <CommandMethod("ImpPdfUnd")>
    Public Shared Sub ImpPdfUnd()
        If VersionValid() Then
            PdfPages()
        End If
    End Sub

    <CommandMethod("ImpShpFil")>
    Public Shared Sub ImpShpFil()
        If VersionValid() Then
            ShapeFile()
        End If
    End Sub

    <CommandMethod("ImpGraFil")>
    Public Shared Sub ImpGraFil()
        If VersionValid() Then
            VectorBlock()
        End If
    End Sub

#End Region

#Region "Inquiry"

    ''' <summary>
    ''' Transparent lets QTR run inside another command, for example at a point prompt, typed with a
    ''' leading apostrophe.
    ''' </summary>
    <CommandMethod("QTR", CommandFlags.Transparent)>
    Public Shared Sub ArcQtrSnp()
        If VersionValid() Then
            QuarterSnap()
        End If
    End Sub

    ''' <summary>
    ''' DO2 is also transparent, so PntStaOffset can be called in the middle of another command.
    ''' </summary>
    <CommandMethod("DO2", CommandFlags.Transparent)>
    Public Shared Sub PntStaOfs()
        If VersionValid() Then
            PntStaOffset()
        End If
    End Sub

    <CommandMethod("InqAreTwo")>
    Public Shared Sub InqAreTwo()
        If VersionValid() Then
            Area2Point()
        End If
    End Sub

    <CommandMethod("InqColPts")>
    Public Shared Sub InqColPts()
        If VersionValid() Then
            CollectPoints()
        End If
    End Sub

    <CommandMethod("InqColUse")>
    Public Shared Sub InqColUse()
        If VersionValid() Then
            Application.ShowModalDialog(New InqColorsUsed)
        End If
    End Sub

    <CommandMethod("InqCntLay")>
    Public Shared Sub InqCntLay()
        If VersionValid() Then
            CountBylayer()
        End If
    End Sub

    <CommandMethod("InqCrdPre")>
    Public Shared Sub InqCrdPre()
        If VersionValid() Then
            CoordPrecision()
        End If
    End Sub

    <CommandMethod("InqDisCal")>
    Public Shared Sub InqDisCal()
        If VersionValid() Then
            DistCalculator()
        End If
    End Sub

    <CommandMethod("InqDisHvs")>
    Public Shared Sub InqDisHvs()
        If VersionValid() Then
            Dist2Point()
        End If
    End Sub

    <CommandMethod("InqDisPre")>
    Public Shared Sub InqDisPre()
        If VersionValid() Then
            DistPrecision()
        End If
    End Sub

    <CommandMethod("InqDisObj")>
    Public Shared Sub InqDisObj()
        If VersionValid() Then
            DistOnObject()
        End If
    End Sub

    <CommandMethod("InqDotNet")>
    Public Shared Sub InqDotNet()
        If VersionValid() Then
            Application.ShowModalDialog(New InqDotNet)
        End If
    End Sub

    <CommandMethod("InqDetLst")>
    Public Shared Sub InqDetLst()
        If VersionValid() Then
            Application.ShowModalDialog(New InqDetailList)
        End If
    End Sub

    ''' <summary>
    ''' Typed as InqDwgSta, although the Sub is named DwgSta. It calls DrawingReport.
    ''' </summary>
    <CommandMethod("InqDwgSta")>
    Public Shared Sub DwgSta()
        If VersionValid() Then
            DrawingReport()
        End If
    End Sub

    <CommandMethod("InqGrdLst")>
    Public Shared Sub InqGrdLst()
        If VersionValid() Then
            Application.ShowModalDialog(New InqGridList)
        End If
    End Sub

    <CommandMethod("InqObjClo")>
    Public Shared Sub InqObjClo()
        If VersionValid() Then
            ClosestObject()
        End If
    End Sub

    ''' <summary>
    ''' The command first echoes the current HovEna and HovNes flags, then changes at most one of
    ''' them based on the keyword picked.
    ''' </summary>
    <CommandMethod("InqObjHov")>
    Public Shared Sub InqObjHov()
        If VersionValid() Then

            'Display the hover status and return of enabled
            EchoString(ActEdt, "DS> Hover Status [" & IIf(HovEna = True, "Enabled", "Disabled") & "] Showing [" & IIf(HovNes = True, "Nested", "Primary") & "]", True)

            'Build the options
            Dim PmtInp As String = PmtGetKeyWord("DS> Hover Options ", "Disable Enable Primary Nested Settings", "", False)
            ' A reply that matches none of the five keywords falls through every Case and changes
            ' nothing.
            Select Case PmtInp

                Case "Disable"
                    HovEna = False

                Case "Enable"

                    'Warning if enabling when toolpac isn't set to auto-start hover
                    If GenRegistry.RegGetValue("ToolPac", "Hover", "HovIni", False) = False Then
                        ' The warning is only advice. Enable still sets HovEna below, even when
                        ' the registry value HovIni is False.
                        MsgBox("Hover reactors are not turned on, use the Settings option.", vbOKOnly + vbExclamation, "ToolPac")
                    End If
                    ' HovEna and HovNes are shared flags, so the change lasts beyond this command.
                    HovEna = True

                Case "Primary"
                    HovNes = False

                Case "Nested"
                    HovNes = True

                Case "Settings"
                    ' AppSettings is also opened by GenSysDef, which does not set FrmOpt first, so
                    ' there the dialog sees whatever value the last command left.
                    FrmOpt = "PagHover"
                    Application.ShowModalDialog(New AppSettings)

            End Select

        End If
    End Sub

    <CommandMethod("InqObjTwo")>
    Public Shared Sub InqObjTwo()
        If VersionValid() Then
            ClosestTwoObjects()
        End If
    End Sub

    <CommandMethod("InqPntClo")>
    Public Shared Sub InqPntClo()
        If VersionValid() Then
            ClosestTo()
        End If
    End Sub

#Region "Profile Section"

    <CommandMethod("InqProPrp")>
    Public Shared Sub InqProPrp()
        If VersionValid() Then
            ProfileProps()
        End If
    End Sub

    <CommandMethod("InqPstCmp")>
    Public Shared Sub InqPstCmp()
        If VersionValid() Then
            Application.ShowModalDialog(New InqPstComp)
        End If
    End Sub

    <CommandMethod("InqPstLst")>
    Public Shared Sub InqPstLst()
        If VersionValid() Then
            Application.ShowModalDialog(New InqPstList)
        End If
    End Sub

#End Region

    <CommandMethod("InqRecLst", CommandFlags.UsePickSet)>
    Public Shared Sub InqRecLst()
        If VersionValid() Then
            RectangleList()
        End If
    End Sub
#End Region

#Region "Layouts"

    <CommandMethod("LyoBatPrc")>
    Public Shared Sub LyoBatPrc()
        If VersionValid() Then
            Application.ShowModalDialog(New LyoBatchProc)
        End If
    End Sub

    <CommandMethod("LyoDelAll")>
    Public Shared Sub LyoDelAll()
        If VersionValid() Then
            DeleteAll()
        End If
    End Sub

    <CommandMethod("LyoFrmUnd")>
    Public Shared Sub LyoFrmUnd()
        If VersionValid() Then
            Application.ShowModalDialog(New LyoUnderlay)
        End If
    End Sub

    ''' <summary>
    ''' The layout manager palette is created once with a minimum size of 175 by 280.
    ''' </summary>
    <CommandMethod("LyoMgrDia")>
    Public Shared Sub LyoMgrDia()
        If VersionValid() Then
            If LyoMgr Is Nothing Then
                LyoMgr = New PaletteSet("LyoMgrDia", New Guid("A77E5248-43E5-4db9-BE61-2A3F091F8FCA"))
                Dim myControl As New LyoManager
                LyoMgr.Add("LyoMgrDia", myControl)
                LyoMgr.MinimumSize = New Size(175, 280)
            End If
            LyoMgr.Visible = True
        End If
    End Sub

    <CommandMethod("LyoQuiSel")>
    Public Shared Sub LyoQuiSel()
        If VersionValid() Then
            Application.ShowModalDialog(New LyoSelect)
        End If
    End Sub

    <CommandMethod("LyoRecCnv", CommandFlags.UsePickSet)>
    Public Shared Sub LyoRecCnv()
        If VersionValid() Then
            RectConvert()
        End If
    End Sub

    <CommandMethod("LyoSavFil")>
    Public Shared Sub LyoSavFil()
        If VersionValid() Then
            Application.ShowModalDialog(New LyoSaveFile)
        End If
    End Sub

#Region "Viewports"

    <CommandMethod("LyoVptTyp")>
    Public Shared Sub LyoVptTyp()
        If VersionValid() Then
            Polygonal()
        End If
    End Sub

    <CommandMethod("LyoVptTog")>
    Public Shared Sub LyoVptTog()
        If VersionValid() Then
            ToggleLock()
        End If
    End Sub

    <CommandMethod("LyoVptVis")>
    Public Shared Sub LyoVptVis()
        If VersionValid() Then
            Application.ShowModalDialog(New LyoViewPortLayVis)
        End If
    End Sub

#End Region

    <CommandMethod("LyoVueCnv")>
    Public Shared Sub LyoVueCnv()
        If VersionValid() Then
            ViewConvert()
        End If
    End Sub

#End Region

#Region "Layers"

    ''' <summary>
    ''' LayCmdOnn and LayCmdOff only set the shared CmdLay flag and run without the VersionValid()
    ''' check.
    ''' </summary>
    <CommandMethod("LayCmdOnn")>
    Public Shared Sub LayCmdOnn()
        CmdLay = True
    End Sub

    <CommandMethod("LayCmdOff")>
    Public Shared Sub LayCmdOff()
        CmdLay = False
    End Sub

    <CommandMethod("LayLitObj")>
    Public Shared Sub LayLitObj()
        If VersionValid() Then
            SelectObjects()
        End If
    End Sub

    <CommandMethod("LayStaCmp")>
    Public Shared Sub LayStaCmp()
        If VersionValid() Then
            Application.ShowModalDialog(New LayStateComp)
        End If
    End Sub

#Region " Quick Layer Save/Load "

    <CommandMethod("LayStaQui")>
    Public Shared Sub LayStaQui()
        If VersionValid() Then
            Application.ShowModalDialog(New LayStateQsave)
        End If
    End Sub

#End Region

#Region " Layer Tables "

    <CommandMethod("LayTblEra")>
    Public Shared Sub LayTblEra()
        If VersionValid() Then
            EraseObjects()
        End If
    End Sub

    ''' <summary>
    ''' TableProcess(2) is undone by TableRestore(2) in LayTblThw. Each numeric code has to match
    ''' between the process command and its restore command.
    ''' </summary>
    <CommandMethod("LayTblFrz")>
    Public Shared Sub LayTblFrz()
        If VersionValid() Then
            TableProcess(2)
        End If
    End Sub

    <CommandMethod("LayTblJoi")>
    Public Shared Sub LayTblJoi()
        If VersionValid() Then
            MoveObjects()
        End If
    End Sub

    <CommandMethod("LayTblLib")>
    Public Shared Sub LayTblLib()
        If VersionValid() Then
            Application.ShowModalDialog(New LayLibrarian)
        End If
    End Sub

    ''' <summary>
    ''' Code 1 pairs with TableRestore(1) in LayTblUnl.
    ''' </summary>
    <CommandMethod("LayTblLok")>
    Public Shared Sub LayTblLok()
        If VersionValid() Then
            TableProcess(1)
        End If
    End Sub

    <CommandMethod("LayTblMan")>
    Public Shared Sub LayTblMan()
        If VersionValid() Then
            Application.ShowModalDialog(New LayManager)
        End If
    End Sub

    ''' <summary>
    ''' Code 3 pairs with TableRestore(3) in LayTblOnn.
    ''' </summary>
    <CommandMethod("LayTblOff")>
    Public Shared Sub LayTblOff()
        If VersionValid() Then
            TableProcess(3)
        End If
    End Sub

    ''' <summary>
    ''' TableRestore(3) undoes what LayTblOff did with TableProcess(3).
    ''' </summary>
    <CommandMethod("LayTblOnn")>
    Public Shared Sub LayTblOnn()
        If VersionValid() Then
            TableRestore(3)
        End If
    End Sub

    <CommandMethod("LayTblPrp")>
    Public Shared Sub LayTblPrp()
        If VersionValid() Then
            Application.ShowModalDialog(New LayProperties)
        End If
    End Sub

    <CommandMethod("LayTblRep")>
    Public Shared Sub LayTblRep()
        If VersionValid() Then
            Application.ShowModalDialog(New LayReport())
        End If
    End Sub

    ''' <summary>
    ''' Qualified with LayCmdUtils because other modules also define a SetCurrent.
    ''' </summary>
    <CommandMethod("LayTblSet")>
    Public Shared Sub LayTblSet()
        If VersionValid() Then
            LayCmdUtils.SetCurrent()
        End If
    End Sub

    <CommandMethod("LayTblThw")>
    Public Shared Sub LayTblThw()
        If VersionValid() Then
            TableRestore(2)
        End If
    End Sub

    <CommandMethod("LayTblUnl")>
    Public Shared Sub LayTblUnl()
        If VersionValid() Then
            TableRestore(1)
        End If
    End Sub

#End Region

#End Region

#Region "General"

    ''' <summary>
    ''' AU is transparent, so AltUnits can be called in the middle of another command.
    ''' </summary>
    <CommandMethod("AU", CommandFlags.Transparent)>
    Public Shared Sub GenAltUni()
        If VersionValid() Then
            AltUnits()
        End If
    End Sub


    <CommandMethod("GenAidDel")>
    Public Shared Sub GenAidDel()
        If VersionValid() Then
            Application.ShowModalDialog(New AppIdDelete)
        End If
    End Sub

    <CommandMethod("GenAidLst")>
    Public Shared Sub GenAidLst()
        If VersionValid() Then
            AppIdList()
        End If
    End Sub

    <CommandMethod("GenAidRen")>
    Public Shared Sub GenAidRen()
        If VersionValid() Then
            Application.ShowModalDialog(New AppIdRename)
        End If
    End Sub

    <CommandMethod("GenDwgNot")>
    Public Shared Sub GenDwgNot()
        If VersionValid() Then
            Application.ShowModalDialog(New GenDwgNotes)
        End If
    End Sub

    <CommandMethod("GenLtpMgr")>
    Public Shared Sub GenLtpMgr()
        If VersionValid() Then
            Application.ShowModalDialog(New LtypeManager)
        End If
    End Sub

    <CommandMethod("GenLinLeg")>
    Public Shared Sub GenLinLeg()
        If VersionValid() Then
            Application.ShowModalDialog(New LtypeLegend)
        End If
    End Sub

    <CommandMethod("GenLtpScl")>
    Public Shared Sub GenLtpScl()
        If VersionValid() Then
            Application.ShowModalDialog(New LtypeScale)
        End If
    End Sub

    <CommandMethod("GenPtsImp")>
    Public Shared Sub GenPtsImp()
        If VersionValid() Then
            PointFile()
        End If
    End Sub

    <CommandMethod("GenPtsExp")>
    Public Shared Sub GenPtsExp()
        If VersionValid() Then
            Application.ShowModalDialog(New PntExport)
        End If
    End Sub

    <CommandMethod("GenPltFil")>
    Public Shared Sub GenPltFil()
        If VersionValid() Then
            Application.ShowModalDialog(New PlotFileMgr)
        End If
    End Sub

    <CommandMethod("GenPltMrg")>
    Public Shared Sub GenPltMrg()
        If VersionValid() Then
            Application.ShowModalDialog(New PlotMailMerge)
        End If
    End Sub

    <CommandMethod("GenQuiKey")>
    Public Shared Sub GenQuiKey()
        If VersionValid() Then
            Application.ShowModalDialog(New QuickKeys)
        End If
    End Sub

    ''' <summary>
    ''' Opens AppSettings with whatever FrmOpt currently holds, since nothing here resets it.
    ''' </summary>
    <CommandMethod("GenSysDef")>
    Public Shared Sub GenSysDef()
        If VersionValid() Then
            Application.ShowModalDialog(New AppSettings)
        End If
    End Sub

    ''' <summary>
    ''' At version number 19 or above, the built-in SYSVDLG is sent without the VersionValid()
    ''' check. Below 19, the program's own VariableEdit dialog is shown after the check.
    ''' </summary>
    <CommandMethod("GenVarEdt")>
    Public Shared Sub GenVarEdt()
        ' The "_." prefix asks for the English, built-in form of the command, even if it has been
        ' redefined.
        If VersionNum(ActEdt) >= 19 Then
            SendCommand(ActEdt, "_.SYSVDLG" & vbCr, False, True, True)
        Else
            If VersionValid() Then
                Application.ShowModalDialog(New VariableEdit)
            End If
        End If
    End Sub

#End Region

#Region "Objects"

    <CommandMethod("ObjAcqPrp")>
    Public Shared Sub ObjAcqPrp()
        If VersionValid() Then
            Application.ShowModalDialog(New ObjAcqProps)
        End If
    End Sub


    <CommandMethod("ObjAliStk")>
    Public Shared Sub ObjAliStk()
        If VersionValid() Then
            AlignStack()
        End If
    End Sub

    <CommandMethod("ObjBrkDiv")>
    Public Shared Sub ObjBrkDiv()
        If VersionValid() Then
            BreakDivide()
        End If
    End Sub

    <CommandMethod("ObjBrkMea")>
    Public Shared Sub ObjBrkMea()
        If VersionValid() Then
            BreakMeasure()
        End If
    End Sub

    <CommandMethod("ObjBrkPnt")>
    Public Shared Sub ObjBrkPnt()
        If VersionValid() Then
            BreakAtPoint()
        End If
    End Sub

    <CommandMethod("ObjBrkObj")>
    Public Shared Sub ObjBrkObj()
        If VersionValid() Then
            BreakObjectsByObjectsBothWays()
        End If
    End Sub


    <CommandMethod("ObjClnCir", CommandFlags.UsePickSet)>
    Public Shared Sub ObjClnCir()
        If VersionValid() Then
            CircleClean()
        End If
    End Sub

    <CommandMethod("ObjCirRes", CommandFlags.UsePickSet)>
    Public Shared Sub ObjCirRes()
        If VersionValid() Then
            CircleRestore()
        End If
    End Sub

    ''' <summary>
    ''' ConvertType is qualified with ObjCmdUtils because PathCmdUtils also has a ConvertType, used
    ''' by PthCnvTyp.
    ''' </summary>
    <CommandMethod("ObjCnvTyp")>
    Public Shared Sub ObjCnvTyp()
        If VersionValid() Then
            ObjCmdUtils.ConvertType()
        End If
    End Sub

    ''' <summary>
    ''' DatEdt keeps keyboard focus once used, like KeyNot and SubSel, and has a minimum size of 275
    ''' by 75.
    ''' </summary>
    <CommandMethod("ObjDatMgr")>
    Public Shared Sub ObjDatMgr()
        If VersionValid() Then
            If DatEdt Is Nothing Then
                DatEdt = New PaletteSet("ObjDatMgr", New Guid("138CB1BA-DD8A-44CA-8248-40C1DFC7D11E"))
                Dim myControl As New ObjDataEdit
                DatEdt.Add("ObjDatMgr", myControl)
                DatEdt.MinimumSize = New Size(275, 75)
                DatEdt.KeepFocus = True
            End If
            DatEdt.Visible = True
        End If
    End Sub

    <CommandMethod("ObjDelDup", CommandFlags.UsePickSet)>
    Public Shared Sub ObjDelDup()
        If VersionValid() Then
            DeleteDups()
        End If
    End Sub

    <CommandMethod("ObjDelNul")>
    Public Shared Sub ObjDelNul()
        If VersionValid() Then
            DelNullText()
        End If
    End Sub

    <CommandMethod("ObjDelPrx")>
    Public Shared Sub ObjDelPrx()
        If VersionValid() Then
            DelProxies()
        End If
    End Sub

    <CommandMethod("ObjDelZer", CommandFlags.UsePickSet)>
    Public Shared Sub ObjDelZer()
        If VersionValid() Then
            DelZeroLen()
        End If
    End Sub

    <CommandMethod("ObjElvTxt")>
    Public Shared Sub ObjElvTxt()
        If VersionValid() Then
            ElevateAnno()
        End If
    End Sub


    ''' <summary>
    ''' ExplodeLow receives any objects that were selected before the command started.
    ''' </summary>
    <CommandMethod("ObjExpLow", CommandFlags.UsePickSet)>
    Public Shared Sub ObjExpLow()
        If VersionValid() Then
            ExplodeLow()
        End If
    End Sub

    <CommandMethod("ObjGluLin")>
    Public Shared Sub ObjGluLin()
        If VersionValid() Then
            GlueLines()
        End If
    End Sub

#Region "Group Section"

    ''' <summary>
    ''' ObjGrpCmd is reached through ObjGroupCmd, so the command method and the routine can share
    ''' the name without clashing.
    ''' </summary>
    <CommandMethod("ObjGrpCmd")>
    Public Shared Sub ObjGrpCmd()
        If VersionValid() Then
            ObjGroupCmd.ObjGrpCmd()
        End If
    End Sub


    <CommandMethod("ObjGrpMgr")>
    Public Shared Sub ObjGrpMgr()
        If VersionValid() Then
            Application.ShowModalDialog(New ObjGroupDia)
        End If
    End Sub

#End Region

    <CommandMethod("ObjHypEdt")>
    Public Shared Sub ObjHypEdt()
        If VersionValid() Then
            Application.ShowModalDialog(New ObjHyperEdit)
        End If
    End Sub

    <CommandMethod("ObjHypOpn")>
    Public Shared Sub ObjHypOpn()
        If VersionValid() Then
            HyperLaunch()
        End If
    End Sub

    <CommandMethod("ObjLayCol", CommandFlags.UsePickSet)>
    Public Shared Sub ObjLayCol()
        If VersionValid() Then
            LayerByColor()
        End If
    End Sub

    <CommandMethod("ObjLayTyp", CommandFlags.UsePickSet)>
    Public Shared Sub ObjLayTyp()
        If VersionValid() Then
            LayerByType()
        End If
    End Sub

    <CommandMethod("ObjMgrDia")>
    Public Shared Sub ObjMgrDia()
        If VersionValid() Then
            Application.ShowModalDialog(New ObjManager)
        End If
    End Sub


    ''' <summary>
    ''' Flatten is qualified with ObjCmdUtils and can use a pre-selection.
    ''' </summary>
    <CommandMethod("ObjModFlt", CommandFlags.UsePickSet)>
    Public Shared Sub ObjModFlt()
        If VersionValid() Then
            ObjCmdUtils.Flatten()
        End If
    End Sub

    <CommandMethod("ObjNudMov")>
    Public Shared Sub ObjNudMov()
        If VersionValid() Then
            Application.ShowModalDialog(New ObjNudge)
        End If
    End Sub

    <CommandMethod("ObjOfsTwo", CommandFlags.UsePickSet)>
    Public Shared Sub ObjOfsTwo()
        If VersionValid() Then
            OffsetsDual()
        End If
    End Sub

    <CommandMethod("ObjOidCmd")>
    Public Shared Sub ObjOidCmd()
        If VersionValid() Then
            HandleCmds()
        End If
    End Sub

    <CommandMethod("ObjPrpGrd")>
    Public Shared Sub ObjPrpGrd()
        If VersionValid() Then
            Application.ShowModalDialog(New ObjPropGrid)
        End If
    End Sub

    <CommandMethod("ObjPurExt")>
    Public Shared Sub ObjPurExt()
        If VersionValid() Then
            PurgeExternals()
        End If
    End Sub

    <CommandMethod("ObjRotCtr", CommandFlags.UsePickSet)>
    Public Shared Sub ObjRotCtr()
        If VersionValid() Then
            RotateMiddle()
        End If
    End Sub

    <CommandMethod("ObjRotObj")>
    Public Shared Sub ObjRotObj()
        If VersionValid() Then
            RotateOptions()
        End If
    End Sub

    <CommandMethod("ObjSclCtr", CommandFlags.UsePickSet)>
    Public Shared Sub ObjSclCtr()
        If VersionValid() Then
            ScaleMiddle()
        End If
    End Sub

    <CommandMethod("ObjSclUni")>
    Public Shared Sub ObjSclUni()
        If VersionValid() Then
            ScaleUnits()
        End If
    End Sub

    <CommandMethod("ObjSclXyz", CommandFlags.UsePickSet)>
    Public Shared Sub ObjSclXyz()
        If VersionValid() Then
            ScaleXYZ()
        End If
    End Sub

    <CommandMethod("ObjSelAre", CommandFlags.UsePickSet)>
    Public Shared Sub ObjSelAre()
        If VersionValid() Then
            SelectByArea()
        End If
    End Sub

    <CommandMethod("ObjSelElv", CommandFlags.UsePickSet)>
    Public Shared Sub ObjSelElv()
        If VersionValid() Then
            SelectByElev()
        End If
    End Sub

    <CommandMethod("ObjSelNon", CommandFlags.UsePickSet)>
    Public Shared Sub ObjSelNon()
        If VersionValid() Then
            SelectNon()
        End If
    End Sub

    ''' <summary>
    ''' ObjCmdUtils.SetCurrent is one of three SetCurrent routines that this class calls with full
    ''' qualification.
    ''' </summary>
    <CommandMethod("ObjSetCur", CommandFlags.UsePickSet)>
    Public Shared Sub ObjSetCur()
        If VersionValid() Then
            ObjCmdUtils.SetCurrent()
        End If
    End Sub

    <CommandMethod("ObjShrWrp", CommandFlags.UsePickSet)>
    Public Shared Sub ObjShrWrp()
        If VersionValid() Then
            ShrinkWrap()
        End If
    End Sub

    <CommandMethod("ObjSnpOpt")>
    Public Shared Sub ObjSnpOpt()
        If VersionValid() Then
            SnapOptions()
        End If
    End Sub

    <CommandMethod("ObjUcsFix", CommandFlags.UsePickSet)>
    Public Shared Sub ObjUcsFix()
        If VersionValid() Then
            FixExtrusion()
        End If
    End Sub

    <CommandMethod("ObjUndDel")>
    Public Shared Sub ObjUndDel()
        If VersionValid() Then
            Application.ShowModalDialog(New ObjUnErase)
        End If
    End Sub

#Region "XData Strip"

    ''' <summary>
    ''' XDataStrip can act on objects selected before the command starts.
    ''' </summary>
    <CommandMethod("ObjXdaStr", CommandFlags.UsePickSet)>
    Public Shared Sub ObjXdaStr()
        If VersionValid() Then
            XDataStrip()
        End If
    End Sub

#End Region

#End Region

#Region "Paths"

    ''' <summary>
    ''' PFV is transparent, so Follow can feed points to another command that is still running.
    ''' </summary>
    <CommandMethod("PFV", CommandFlags.Transparent)>
    Public Shared Sub PthFolVtx()
        If VersionValid() Then
            [Follow]()
        End If
    End Sub

    ''' <summary>
    ''' Break is qualified with PathCmdUtils because SurCmdUtils also has a Break, used by
    ''' SurBrkObj.
    ''' </summary>
    <CommandMethod("PthBrkOpt")>
    Public Shared Sub PthBrkOpt()
        If VersionValid() Then
            PathCmdUtils.Break()
        End If
    End Sub

    ''' <summary>
    ''' The square brackets only quote the identifier; they do not change which Close routine is
    ''' called.
    ''' </summary>
    <CommandMethod("PthClsOpt")>
    Public Shared Sub PthClsOpt()
        If VersionValid() Then
            [Close]()
        End If
    End Sub

    <CommandMethod("PthCnvTyp")>
    Public Shared Sub PthCnvTyp()
        If VersionValid() Then
            PathCmdUtils.ConvertType()
        End If
    End Sub

    <CommandMethod("PthChgOrg")>
    Public Shared Sub PthChgOrg()
        If VersionValid() Then
            Origin()
        End If
    End Sub

    <CommandMethod("PthDatOut")>
    Public Shared Sub PthDatOut()
        If VersionValid() Then
            Output()
        End If
    End Sub

    <CommandMethod("PthDifCmp")>
    Public Shared Sub PthDifCmp()
        If VersionValid() Then
            Difference()
        End If
    End Sub

    <CommandMethod("PthDrwOfs")>
    Public Shared Sub PthDrwOfs()
        If VersionValid() Then
            Offsets()
        End If
    End Sub

    <CommandMethod("PthElvOpt")>
    Public Shared Sub PthElvOpt()
        If VersionValid() Then
            Elevations()
        End If
    End Sub

    <CommandMethod("PthGeoAud")>
    Public Shared Sub PthGeoAud()
        If VersionValid() Then
            Audit()
        End If
    End Sub

    <CommandMethod("PthGrdElv")>
    Public Shared Sub PthGrdElv()
        If VersionValid() Then
            Grade()
        End If
    End Sub

    <CommandMethod("PthInqSta")>
    Public Shared Sub PthInqSta()
        If VersionValid() Then
            Stats()
        End If
    End Sub

    <CommandMethod("PthMrkOpt")>
    Public Shared Sub PthMrkOpt()
        If VersionValid() Then
            Mark()
        End If
    End Sub

    ''' <summary>
    ''' Project is qualified because PolyCmdUtils also has a Project, called by PlnPrjVtx.
    ''' </summary>
    <CommandMethod("PthPrjSur")>
    Public Shared Sub PthPrjSur()
        If VersionValid() Then
            PathCmdUtils.Project()
        End If
    End Sub

#Region "Path Remove/Restore Arcs"

    <CommandMethod("PthRemArc")>
    Public Shared Sub PthRemArc()
        If VersionValid() Then
            RemoveArcs()
        End If
    End Sub

    <CommandMethod("PthResArc")>
    Public Shared Sub PthResArc()
        If VersionValid() Then
            RestoreArcs()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' PathCmdUtils.Scale is a different routine from the BlkCmdUtils.Scale that BlkSclIns calls.
    ''' </summary>
    <CommandMethod("PthSclOpt")>
    Public Shared Sub PthSclOpt()
        If VersionValid() Then
            PathCmdUtils.Scale()
        End If
    End Sub

    <CommandMethod("PthSelCmd")>
    Public Shared Sub PthSelCmd()
        If VersionValid() Then
            SelectBy()
        End If
    End Sub

    <CommandMethod("PthSegAdj")>
    Public Shared Sub PthSegAdj()
        If VersionValid() Then
            PathCmdUtils.Segment()
        End If
    End Sub

    <CommandMethod("PthSegRev")>
    Public Shared Sub PthSegRev()
        If VersionValid() Then
            Reverse()
        End If
    End Sub

    <CommandMethod("PthSegStr")>
    Public Shared Sub PthSegStr()
        If VersionValid() Then
            Straighten()
        End If
    End Sub

    <CommandMethod("PthSetClk")>
    Public Shared Sub PthSetClk()
        If VersionValid() Then
            SetClkWise()
        End If
    End Sub

#Region "Paths ~ Vertex"

    <CommandMethod("PthVtxDen")>
    Public Shared Sub PthVtxDen()
        If VersionValid() Then
            Densify()
        End If
    End Sub

    ''' <summary>
    ''' Fillet is qualified because PolyCmdUtils also has a Fillet, used by PlnFilMul.
    ''' </summary>
    <CommandMethod("PthVtxFil")>
    Public Shared Sub PthVtxFil()
        If VersionValid() Then
            PathCmdUtils.Fillet()
        End If
    End Sub

    <CommandMethod("PthVtxIns")>
    Public Shared Sub PthVtxIns()
        If VersionValid() Then
            Insert()
        End If
    End Sub

    <CommandMethod("PthVtxLin")>
    Public Shared Sub PthVtxLin()
        If VersionValid() Then
            Linear()
        End If
    End Sub

    <CommandMethod("PthVtxTag")>
    Public Shared Sub PthVtxTag()
        If VersionValid() Then
            TagEdit()
        End If
    End Sub

    <CommandMethod("PthVtxWed")>
    Public Shared Sub PthVtxWed()
        If VersionValid() Then
            Weed()
        End If
    End Sub

#End Region

#End Region

#Region "Polylines"

    <CommandMethod("PlnClsChk")>
    Public Shared Sub PlnClsChk()
        If VersionValid() Then
            FixClose()
        End If
    End Sub

    <CommandMethod("PlnCnvInt")>
    Public Shared Sub PlnCnvInt()
        If VersionValid() Then
            ConvTo3dByIsect()
        End If
    End Sub

    <CommandMethod("PlnCnvNod")>
    Public Shared Sub PlnCnvNod()
        If VersionValid() Then
            ConvTo3dByNodes()
        End If
    End Sub

    <CommandMethod("PlnDrwCon")>
    Public Shared Sub PlnDrwCon()
        If VersionValid() Then
            DrawContinue()
        End If
    End Sub


    <CommandMethod("PlnDrwMid")>
    Public Shared Sub PlnDrwMid()
        If VersionValid() Then
            DrawMidway()
        End If
    End Sub

    <CommandMethod("PlnEdtDia")>
    Public Shared Sub PlnEdtDia()
        If VersionValid() Then
            Application.ShowModalDialog(New PolyEditor)
        End If
    End Sub

    <CommandMethod("PlnEdtElv")>
    Public Shared Sub PlnEdtElv()
        If VersionValid() Then
            Application.ShowModalDialog(New PolyEditElev)
        End If
    End Sub

    ''' <summary>
    ''' PolyCmdUtils.Fillet receives any pre-selection through UsePickSet.
    ''' </summary>
    <CommandMethod("PlnFilMul", CommandFlags.UsePickSet)>
    Public Shared Sub PlnFilMul()
        If VersionValid() Then
            PolyCmdUtils.Fillet()
        End If
    End Sub

    <CommandMethod("PlnGrdRep")>
    Public Shared Sub PlnGrdRep()
        If VersionValid() Then
            Application.ShowModalDialog(New PolyGradeRep)
        End If
    End Sub

    <CommandMethod("PlnMetBnd")>
    Public Shared Sub PlnMetBnd()
        If VersionValid() Then
            Application.ShowModalDialog(New PolyMetsBnds)
        End If
    End Sub

    <CommandMethod("PlnOfs3dp")>
    Public Shared Sub PlnOfs3dp()
        If VersionValid() Then
            Offset3d()
        End If
    End Sub

    <CommandMethod("PlnProWid", CommandFlags.UsePickSet)>
    Public Shared Sub PlnProWid()
        If VersionValid() Then
            Proportional()
        End If
    End Sub

    ''' <summary>
    ''' The polyline version of Project, as opposed to PathCmdUtils.Project.
    ''' </summary>
    <CommandMethod("PlnPrjVtx")>
    Public Shared Sub PlnPrjVtx()
        If VersionValid() Then
            PolyCmdUtils.Project()
        End If
    End Sub

    <CommandMethod("PlnPrpSla")>
    Public Shared Sub PlnPrpSla()
        If VersionValid() Then
            Slant()
        End If
    End Sub

    <CommandMethod("PlnSetDir")>
    Public Shared Sub PlnSetDir()
        If VersionValid() Then
            Application.ShowModalDialog(New PolyDirection)
        End If
    End Sub

    <CommandMethod("PlnSplCom", CommandFlags.UsePickSet)>
    Public Shared Sub PlnSplCom()
        If VersionValid() Then
            Commit()
        End If
    End Sub


    <CommandMethod("PlnVtxDel")>
    Public Shared Sub PlnVtxDel()
        If VersionValid() Then
            VertexDelete()
        End If
    End Sub

    <CommandMethod("PlnVtxEdt")>
    Public Shared Sub PlnVtxEdt()
        If VersionValid() Then
            VertexEdit()
        End If
    End Sub

    <CommandMethod("PlnVtxIns")>
    Public Shared Sub PlnVtxIns()
        If VersionValid() Then
            VertexInsert()
        End If
    End Sub

#End Region

#Region "Solids"

    ''' <summary>
    ''' Typed as SolConHul, although the Sub is named SurConHul. ConvexHull can use a pre-selection.
    ''' </summary>
    <CommandMethod("SolConHul", CommandFlags.UsePickSet)>
    Public Shared Sub SurConHul()
        If VersionValid() Then
            ConvexHull()
        End If
    End Sub

    ''' <summary>
    ''' Besides the version check, this command also asks StlOutCapable() before exploding anything.
    ''' </summary>
    <CommandMethod("SolExpFac", CommandFlags.UsePickSet)>
    Public Shared Sub SurExpFac()
        If VersionValid() Then
            ' When StlOutCapable() returns False, only a message is echoed and no object is
            ' changed.
            If StlOutCapable() = True Then
                ExplodeToFaces()
            Else
                EchoString(ActEdt, "DS> Current engine cannot process this command", True)
            End If
        End If
    End Sub

    <CommandMethod("SolExtPth", CommandFlags.UsePickSet)>
    Public Shared Sub SolExtPth()
        If VersionValid() Then
            ExtrudePath()
        End If
    End Sub

#End Region

#Region "Surfaces"

    ''' <summary>
    ''' Break is qualified with SurCmdUtils to keep it apart from PathCmdUtils.Break.
    ''' </summary>
    <CommandMethod("SurBrkObj")>
    Public Shared Sub SurBrkObj()
        If VersionValid() Then
            SurCmdUtils.Break()
        End If
    End Sub

#Region "User command based utilities"

    <CommandMethod("SurDrwCon")>
    Public Shared Sub SurDrwCon()
        If VersionValid() Then
            Contour()
        End If
    End Sub

    <CommandMethod("SurDrwEdg")>
    Public Shared Sub SurDrwEdg()
        If VersionValid() Then
            Edges()
        End If
    End Sub

#End Region

    <CommandMethod("SurFacCon")>
    Public Shared Sub SurFacCon()
        If VersionValid() Then
            FacCmdUtils.FaceCmds()
        End If
    End Sub

    <CommandMethod("SurInqRep")>
    Public Shared Sub SurInqRep()
        If VersionValid() Then
            SurCmdUtils.Report()
        End If
    End Sub

    <CommandMethod("SurMakNew", CommandFlags.UsePickSet)>
    Public Shared Sub SurMakNew()
        If VersionValid() Then
            SurCmdUtils.Create()
        End If
    End Sub

#Region "Procedure based utilities"

    <CommandMethod("SurMesCnv")>
    Public Shared Sub SurMesCnv()
        If VersionValid() Then
            ConvertFile()
        End If
    End Sub
#End Region

    <CommandMethod("SurMesFrg", CommandFlags.UsePickSet)>
    Public Shared Sub SurMesFrg()
        If VersionValid() Then
            ExplodeMesh()
        End If
    End Sub

    <CommandMethod("SurMesImp")>
    Public Shared Sub SurMesImp()
        If VersionValid() Then
            ImportFile()
        End If
    End Sub

    ''' <summary>
    ''' Statistics is qualified with MesCmdUtils, like the other module-qualified calls in this
    ''' class.
    ''' </summary>
    <CommandMethod("SurMesSta")>
    Public Shared Sub SurMesSta()
        If VersionValid() Then
            MesCmdUtils.Statistics()
        End If
    End Sub

#End Region

#Region "Tables"

    <CommandMethod("TblCnvAtt")>
    Public Shared Sub TblCnvAtt()
        If VersionValid() Then
            Application.ShowModalDialog(New TblConvBlock)
        End If
    End Sub

    <CommandMethod("TblCnvMtx")>
    Public Shared Sub TblCnvMtx()
        If VersionValid() Then
            Application.ShowModalDialog(New TblConvMtext)
        End If
    End Sub

    <CommandMethod("TblCnvTxt")>
    Public Shared Sub TblCnvTxt()
        If VersionValid() Then
            Application.ShowModalDialog(New TblConvText)
        End If
    End Sub

    ''' <summary>
    ''' The four export commands differ only in the TblPrcFmt value passed: Clip, File, Word and
    ''' Excel.
    ''' </summary>
    <CommandMethod("TblExpClp")>
    Public Shared Sub TblExpClp()
        If VersionValid() Then
            ExportTo(TblPrcFmt.Clip)
        End If
    End Sub

    <CommandMethod("TblExpFil")>
    Public Shared Sub TblExpFil()
        If VersionValid() Then
            ExportTo(TblPrcFmt.File)
        End If
    End Sub

    <CommandMethod("TblExpWrd")>
    Public Shared Sub TblExpWrd()
        If VersionValid() Then
            ExportTo(TblPrcFmt.Word)
        End If
    End Sub

    <CommandMethod("TblExpXls")>
    Public Shared Sub TblExpXls()
        If VersionValid() Then
            ExportTo(TblPrcFmt.Excel)
        End If
    End Sub

    ''' <summary>
    ''' ImportFrom uses the same TblPrcFmt values, with Clip, File and Excel as the sources.
    ''' </summary>
    <CommandMethod("TblImpClp")>
    Public Shared Sub TblImpClp()
        If VersionValid() Then
            ImportFrom(TblPrcFmt.Clip)
        End If
    End Sub

    <CommandMethod("TblImpFil")>
    Public Shared Sub TblImpFil()
        If VersionValid() Then
            ImportFrom(TblPrcFmt.File)
        End If
    End Sub

    <CommandMethod("TblImpXls")>
    Public Shared Sub TblImpXls()
        If VersionValid() Then
            ImportFrom(TblPrcFmt.Excel)
        End If
    End Sub

    <CommandMethod("TblInsImg")>
    Public Shared Sub TblInsImg()
        If VersionValid() Then
            InsertImage()
        End If
    End Sub

    <CommandMethod("TblMakCal")>
    Public Shared Sub TblMakCal()
        If VersionValid() Then
            Application.ShowModalDialog(New TblCalendar)
        End If
    End Sub

    <CommandMethod("TblMakNew")>
    Public Shared Sub TblMakNew()
        If VersionValid() Then
            Application.ShowModalDialog(New TblCreateNew)
        End If
    End Sub

    <CommandMethod("TblModDec")>
    Public Shared Sub TblModDec()
        If VersionValid() Then
            StripCodes()
        End If
    End Sub

    <CommandMethod("TblModJoi")>
    Public Shared Sub TblModJoi()
        If VersionValid() Then
            JoinTwo()
        End If
    End Sub

    <CommandMethod("TblSrtRow")>
    Public Shared Sub TblSrtRow()
        If VersionValid() Then
            Application.ShowModalDialog(New TblSortRows)
        End If
    End Sub

    <CommandMethod("TblStyScl")>
    Public Shared Sub TblStyScl()
        If VersionValid() Then
            StyleScale()
        End If
    End Sub

    ''' <summary>
    ''' The sub-selection palette is created once with a minimum size of 230 by 265, and KeepFocus
    ''' holds keyboard focus on it.
    ''' </summary>
    <CommandMethod("TblSubSel")>
    Public Shared Sub TblSubSel()
        If VersionValid() Then
            If SubSel Is Nothing Then
                SubSel = New PaletteSet("TblSubSel", New Guid("F64F5D65-43D8-46B3-A1A2-C822AB17FCD6"))
                Dim myControl As New TblSubSelection
                SubSel.Add("TblSubSel", myControl)
                SubSel.MinimumSize = New Size(230, 265)
                SubSel.KeepFocus = True
            End If
            SubSel.Visible = True
        End If
    End Sub

#End Region

#Region "Xrefs"

    ''' <summary>
    ''' The Xref commands use the same version check. Only XrfOpnDwg opens files afterwards.
    ''' </summary>
    <CommandMethod("XrfAttMul")>
    Public Shared Sub XrfAttMul()
        If VersionValid() Then
            Application.ShowModalDialog(New XrefAttach)
        End If
    End Sub

    <CommandMethod("XrfDetMul")>
    Public Shared Sub XrfDetMul()
        If VersionValid() Then
            Application.ShowModalDialog(New XrefDetach())
        End If
    End Sub

    <CommandMethod("XrfDwgMan")>
    Public Shared Sub XrfDwgMan()
        If VersionValid() Then
            Application.ShowModalDialog(New XrefManager)
        End If
    End Sub

    <CommandMethod("XrfExtMul")>
    Public Shared Sub XrfExtMul()
        If VersionValid() Then
            Application.ShowModalDialog(New XrefExtract)
        End If
    End Sub

    <CommandMethod("XrfLayCmp")>
    Public Shared Sub XrfLayCmp()
        If VersionValid() Then
            LayerCompare()
        End If
    End Sub

    <CommandMethod("XrfRevRef")>
    Public Shared Sub XrfRevRef()
        If VersionValid() Then
            Application.ShowModalDialog(New XrefLookup)
        End If
    End Sub

    ''' <summary>
    ''' This follows the same OpnCol pattern as DwgOpnFil: clear, let XrefOpen fill the collection,
    ''' open each path, then activate the last one.
    ''' </summary>
    <CommandMethod("XrfOpnDwg")>
    Public Shared Sub XrfOpnDwg()
        If VersionValid() Then
            OpnCol.Clear()
            Application.ShowModalDialog(New XrefOpen)
            If OpnCol.Count > 0 Then
                Dim StrFil As String = ""
                For Each StrFil In OpnCol
                    SupExtEditor.DwgOpen(ActEdt, StrFil, False)
                Next StrFil
                ' StrFil keeps the last path after the loop, so the last drawing opened is the one
                ' brought forward.
                Activate(ActEdt, StrFil)
            End If
        End If
    End Sub


#Region "Path Type"

    ''' <summary>
    ''' ChangePathType and PurgeUnused are direct wrappers behind the same version check.
    ''' </summary>
    <CommandMethod("XrfPthTyp")>
    Public Shared Sub XrfPthTyp()
        If VersionValid() Then
            ChangePathType()
        End If
    End Sub

    <CommandMethod("XrfPurUnu")>
    Public Shared Sub XrfPurUnu()
        If VersionValid() Then
            PurgeUnused()
        End If
    End Sub

#End Region

#End Region

End Class
