Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Drawing
Imports Color = System.Drawing.Color

' The raster image commands on image files attached to the drawing.
Public Class ImageTests
    ''' <summary>
    ''' Fresh runs before every test, so each test starts from the same reset state however the
    ''' others left it.
    ''' </summary>
    Public Sub New()
        Fresh()
    End Sub

    ''' <summary>
    ''' Created once, on first use of the class; CreateDirectory also succeeds when the folder is
    ''' already there, and Pic overwrites files of the same name in it.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Bin, "imgtest")).FullName

    ' A w x h image file of one colour (blue unless given) but for a red top-left pixel.
    Private Shared Function Pic(name As String, w As Integer, h As Integer, Optional col As Color = Nothing) As String
        ' Color is a structure, so an omitted col is Color.Empty and gives blue; Color.FromArgb(0,
        ' 0, 0, 0) is not IsEmpty, so a fully transparent fill is kept (ImgMakBlk relies on that).
        ' The red pixel at 0,0 lets tests check where the top-left of a file ended up.
        Dim f = Path.Combine(Dir, name)
        Using b As New Bitmap(w, h), g = Graphics.FromImage(b)
            g.Clear(If(col.IsEmpty, Color.Blue, col))
            b.SetPixel(0, 0, Color.Red)
            ' The save format comes from the extension, so "x.bmp", "x.jpg" or "x.tif" become real
            ' files of that type.
            b.Save(f, GenImage.FormatByExt(Path.GetExtension(f)))
        End Using
        Return f
    End Function

    ' Attaches the file at (x,y), w units wide (h high, else as the file); gives the image's handle.
    Private Shared Function Att(f As String, x As Double, y As Double, w As Double, Optional h As Double = 0) As String
        ' With h = 0 the height follows the file's aspect: a 20x10 file attached 4 wide becomes
        ' 4x2.
        Using tr = Db.TransactionManager.StartTransaction()
            SupExtBlockRec.AddImage(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Db), OpenMode.ForWrite), SupExtDatabase.ImageLoad(Db, f, ""), New Point3d(x, y, 0), w, h)
            tr.Commit()
        End Using
        ' The new image is taken as the last one listed; its handle is returned in hex so tests
        ' can type it at a selection prompt.
        Return Img.Last.Handle.Value.ToString("X")
    End Function

    ''' <summary>
    ''' Re-queried on every call, so it always reflects what the commands have done to the drawing
    ''' since.
    ''' </summary>
    Private Shared Function Img() As List(Of RasterImage)
        Return All(Of RasterImage)()
    End Function

    Private Shared Function FileOf(i As RasterImage) As String
        ' Reads the path from the image's definition, which is the file actually shown, including
        ' one a command wrote itself.
        Using tr = Db.TransactionManager.StartTransaction()
            Return CType(tr.GetObject(i.ImageDefId, OpenMode.ForRead), RasterImageDef).ActiveFileName
        End Using
    End Function

    ' The image's file name, lower left corner and size.
    Private Shared Function Desc(i As RasterImage) As String
        ' 0.## drops trailing zeros, e.g. "conl.png 0,0 20x10".
        Return $"{Path.GetFileName(FileOf(i))} {i.Orientation.Origin.X:0.##},{i.Orientation.Origin.Y:0.##} {i.Width:0.##}x{i.Height:0.##}"
    End Function

    Private Shared Function Px(f As String, x As Integer, y As Integer) As Integer
        ' Gives the ARGB value, to compare with Color.X.ToArgb; x and y are pixels, with y counted
        ' down from the top row.
        Using b = GenImage.LoadByStream(f)
            Return b.GetPixel(x, y).ToArgb
        End Using
    End Function

    Private Shared Function Pt(x As Double, y As Double) As Point3d
        Return New Point3d(x, y, 0)
    End Function

    ''' <summary>
    ''' Corners run (x0,y0), (x1,y0), (x1,y1), (x0,y1); adding at NumberOfVertices appends. The
    ''' polyline is not in the drawing until passed to Add.
    ''' </summary>
    Private Shared Function Sq(x0 As Double, y0 As Double, x1 As Double, y1 As Double) As Polyline
        Dim p As New Polyline With {.Closed = True}
        For Each v In {New Point2d(x0, y0), New Point2d(x1, y0), New Point2d(x1, y1), New Point2d(x0, y1)}
            p.AddVertexAt(p.NumberOfVertices, v, 0, 0, 0)
        Next
        Return p
    End Function

    ' The handle of the entity drawn last in model space (the stand-in keeps the order to itself).
    Private Shared Function Top() As String
        Using tr = Db.TransactionManager.StartTransaction()
            ' The model space draw-order table decides what is drawn on top.
            Dim dot = tr.GetObject(CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Db), OpenMode.ForRead), BlockTableRecord).DrawOrderTableId, OpenMode.ForRead)
            ' FullOrder is non-public here, so it is called through reflection; its last id is the
            ' entity drawn on top.
            Return CType(dot.GetType.GetMethod("FullOrder", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dot, Nothing), List(Of ObjectId)).Last.Handle.Value.ToString("X")
        End Using
    End Function

    ' The inserts in a block: position, X scale and colour.
    Private Shared Function Refs(name As String) As List(Of String)
        Using tr = Db.TransactionManager.StartTransaction()
            ' Every entity in the block is cast to BlockReference, so the block must hold only
            ' inserts; e.g. "1,0 2 ff00ff00" is a lime insert at 1,0 stretched to 2 along X.
            Return CType(tr.GetObject(CType(tr.GetObject(Db.BlockTableId, OpenMode.ForRead), BlockTable)(name), OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).
                Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), BlockReference)).Select(Function(r) $"{r.Position.X},{r.Position.Y} {r.ScaleFactors.X} {r.Color.ColorValue.Name}").ToList
        End Using
    End Function

    ' Runs the command; act fills its dialog T from the dialog's own loop (so message boxes get answered); gives the
    ' text of the control named res, then what the command wrote.
    Private Shared Function Dlg(Of T As Form)(command As String, act As Action(Of Form), Optional res As String = "ResMsg") As String
        ' done makes only the first form of type T get act; err carries an exception out of the UI
        ' callback, where throwing would not reach the test.
        Dim done = False, err As Exception = Nothing, msg = ""
        Answer = Function(f)
                     If TypeOf f Is T AndAlso Not done Then
                         done = True
                         ' BeginInvoke runs act after the dialog's loop has started, so message
                         ' boxes act raises arrive at Answer too and are answered.
                         f.BeginInvoke(Sub()
                                           ' The result control is read before the form closes; if
                                           ' there is no control named res, msg is Nothing and
                                           ' adds no text.
                                           Try : act(f) : msg = C(f, res)?.Text : Catch ex As Exception : err = ex : End Try
                                           ' act may already have closed the form, e.g. by
                                           ' pressing a button that closes it.
                                           If f.Visible Then f.Close()
                                       End Sub)
                     End If
                     Return TypeOf f Is T
                 End Function
        Dim out = Run(command)
        ' err and msg are read only after Run returns.
        If err IsNot Nothing Then Throw err
        ' The control's text comes first, so tests can use StartsWith on it.
        Return msg & vbLf & out
    End Function

    Private Shared Function C(f As Form, name As String) As Control
        Return Find(f, Function(x) x.Name = name)
    End Function

    Private Shared Sub Files(f As Form, ParamArray fils As String())
        ' Fills the list directly, with no file picker.
        CType(C(f, "FilLst"), ListBox).Items.AddRange(fils)
    End Sub

    <Fact>
    Public Sub ImgAliFlt_MovesScalesAndTurnsTheImages_AndFloatsWhatCrosses()
        Att(Pic("ali.png", 20, 20), 0, 0, 10)
        Dim ln = Add(New Line(Pt(-50, 10), Pt(50, 10)))(0)
        ' Source 0,0 to 10,0 (length 10) and target 5,5 to 5,25 (length 20, pointing up): "Yes"
        ' scales by 2 and the turn is 90°, so the origin goes to 5,5 and the X axis becomes
        ' (0,20). "ALL" picks what to float.
        Run("ImgAliFlt", "0,0", "10,0", "5,5", "5,25", "Yes", "ALL")
        Dim cs = Img.Single.Orientation
        ' Rounding clears the tiny X left by the 90° turn.
        Assert.Equal("5,5 @0,20", $"{cs.Origin.X},{cs.Origin.Y} @{Math.Round(cs.Xaxis.X, 9)},{cs.Xaxis.Y}")
        ' The line at y = 10 crosses the moved image, so it must end up on top.
        Assert.Equal(ln, Top)
    End Sub

    <Fact>
    Public Sub ImgAppEdt_StartsTheEditProgramOfTheExtension()
        Dim f = Pic("edt.png", 4, 4), sh = Path.Combine(Dir, "edit.sh"), cr = Microsoft.Win32.Registry.ClassesRoot
        File.WriteAllText(sh, "#!/bin/sh" & vbLf & "cp ""$1"" ""$1.edited""")
        Process.Start("chmod", "+x " & sh).WaitForExit()
        ' A stale copy from an earlier run is removed, so the wait below can only succeed from
        ' this run.
        File.Delete(f & ".edited")
        cr.CreateSubKey("pngfile\shell\edit\command").SetValue("", """" & sh & """ ""%1""")
        cr.CreateSubKey(".png").SetValue("", "pngfile")
        Try
            Run("ImgAppEdt", Att(f, 0, 0, 4))
        Finally
            ' The keys are removed even if the command throws, so no later test sees the verb.
            cr.DeleteSubKeyTree(".png")
            cr.DeleteSubKeyTree("pngfile")
        End Try
        ' The editor runs on its own, so the test waits up to 5 seconds for its copy.
        Assert.True(Threading.SpinWait.SpinUntil(Function() File.Exists(f & ".edited"), 5000))
        ' Nothing is registered for .bmp, so the command reports that no editor is defined.
        Assert.Contains("No Editor Application Defined For [BMP] Extension", Run("ImgAppEdt", Att(Pic("edb.bmp", 4, 4), 9, 0, 4)))
    End Sub

    <Fact>
    Public Sub ImgClpBnd_ClipsTheImageToTheBoundary()
        Run("ImgClpBnd", Att(Pic("clp.png", 100, 100), 0, 0, 10), Add(Sq(2, 2, 8, 6))(0))
        ' The image is 10 units over 100 pixels, so 10 pixels a unit, with y counted from the top:
        ' x 2..8 becomes 20..80, y 2..6 becomes 80..40, and the first point is repeated to close.
        Assert.Equal({"20,80", "80,80", "80,40", "20,40", "20,80"}, Img.Single.GetClipBoundary.Cast(Of Point2d).Select(Function(p) $"{p.X:0},{p.Y:0}"))
    End Sub

    <Fact>
    Public Sub ImgGenBnd_DrawsTheClipBoundary_OrSaysTheImageIsNotClipped()
        Dim h = Att(Pic("gen.png", 100, 100), 0, 0, 10)
        Run("ImgGenBnd", h)
        ' The unclipped case is a message the host saw, not command output.
        Assert.Contains(Seen, Function(s) s.Contains("Selected image reference is not clipped."))
        Run("ImgClpBnd", h, Add(Sq(1, 1, 5, 5))(0))
        Run("ImgGenBnd", h)
        ' The newest polyline is the generated boundary; it matches the clip square back in
        ' drawing units.
        Dim pl = All(Of Polyline).Last
        Assert.Equal({"1,1", "5,1", "5,5", "1,5", "1,1"}, Enumerable.Range(0, pl.NumberOfVertices).Select(Function(v) $"{pl.GetPoint3dAt(v).X},{pl.GetPoint3dAt(v).Y}"))
    End Sub

    <Fact>
    Public Sub ImgClpCpy_CopiesTheBitmap_PasteAndUpdateWantOneOnTheClipboard()
        Dim h = Att(Pic("cpy.png", 8, 6), 0, 0, 8)
        ' No image is named: with one image in the drawing the choice is automatic.
        Assert.Contains("Selected Image Copied to Clipboard", Run("ImgClpCpy"))
        ' The clipboard is touched only on the UI thread, as Windows Forms requires.
        OnUi(Sub() Assert.True(Clipboard.ContainsImage))
        OnUi(Sub() Clipboard.Clear())
        Assert.Contains("Clipboard Does Not Appear to Contain an Image", Run("ImgClpPst"))
        Assert.Contains("Clipboard Does Not Appear to Contain an Image", Run("ImgClpUpd", h))
    End Sub

    <Fact>
    Public Sub ImgConMul_MergesTheTilesOfARow_ButNotARotatedOne()
        Dim l = Pic("conl.png", 10, 10), r = Pic("conr.png", 10, 10, Color.Yellow)
        Att(l, 0, 0, 10)
        Att(r, 10, 0, 10)
        ' "ALL" selects, and the empty answer takes the default tolerance.
        Run("ImgConMul", "ALL", "")
        ' The right tile is merged into the left file, now 20 pixels wide, and the right file is
        ' deleted.
        Assert.Equal("conl.png 0,0 20x10", Desc(Img.Single))
        ' Pixel 15,5 lies in the right half, which came from the yellow tile.
        Assert.Equal(Color.Yellow.ToArgb, Px(l, 15, 5))
        Assert.False(File.Exists(r))
        ' A new right tile is turned 90° (0,0→10,0 onto 0,0→0,10 about 20,0, "No" scale), so the
        ' row no longer lines up.
        Run("ImgAliFlt", "20,0", "30,0", "20,0", "20,10", "No", Att(Pic("conr.png", 10, 10), 20, 0, 10))
        Assert.Contains("Rotation or File Type Error", Run("ImgConMul", "ALL", ""))
        ' the right tile drawn first and a little higher: the row still merges from the left
        Fresh()
        l = Pic("conl.png", 10, 10) : r = Pic("conr.png", 10, 10, Color.Yellow)
        Att(r, 10, 0.3, 10)
        Att(l, 0, 0, 10)
        ' The 0.3 offset is within the 0.4 tolerance, so both tiles count as one row, and the
        ' merge still goes into the left file.
        Run("ImgConMul", "ALL", "0.4")
        Assert.Equal(Color.Yellow.ToArgb, Px(l, 15, 5))
    End Sub

    <Fact>
    Public Sub ImgDrwObj_PaintsTheObjectInItsColourAndErasesIt()
        Att(Pic("drw.png", 100, 100, Color.White), 0, 0, 10)
        ' Defaults: the object's own colour (index 1, red) and the object erased. At 10 pixels a
        ' unit, the line at y = 5 is pixel row 50.
        Assert.Contains("Color:Object,  Delete:True", Run("ImgDrwObj", Add(New Line(Pt(1, 5), Pt(9, 5)) With {.ColorIndex = 1})(0)))
        Dim f = FileOf(Img.Single)
        ' Row 20 is y = 8, away from the line, so it stays white.
        Assert.Equal({Color.Red.ToArgb, Color.White.ToArgb}, {Px(f, 50, 50), Px(f, 50, 20)})
        Assert.Empty(All(Of Line))
        ' keywords as shown: COlor then Black, DElete keeps the object
        Fresh()
        Att(Pic("drw2.png", 100, 100, Color.White), 0, 0, 10)
        ' COlor then Black sets the colour, and DElete switches deletion off; the line at y = 8 is
        ' painted on row 20.
        Assert.Contains("Color:Black,  Delete:False", Run("ImgDrwObj", "COlor", "Black", "DElete", Add(New Line(Pt(1, 8), Pt(9, 8)) With {.ColorIndex = 1})(0)))
        Assert.Equal(Color.Black.ToArgb, Px(FileOf(Img.Single), 50, 20))
        Assert.Single(All(Of Line))
    End Sub

    <Fact>
    Public Sub ImgEraAre_WhitensTheOutlinedArea()
        Att(Pic("era.png", 100, 100), 0, 0, 10)
        Run("ImgEraAre", Add(Sq(2, 2, 8, 8))(0))
        Dim f = FileOf(Img.Single)
        ' The square 2..8 covers pixels 20..80, so 50,50 is whitened and 5,50, outside it, keeps
        ' its blue.
        Assert.Equal({Color.White.ToArgb, Color.Blue.ToArgb}, {Px(f, 50, 50), Px(f, 5, 50)})
        ' a file type the editor does not load is left as it is
        Fresh()
        Att(Pic("era.jpeg", 10, 10), 0, 0, 10)
        ' The JPEG is only checked not to crash the command.
        Assert.DoesNotContain("Unhandled exception", Run("ImgEraAre", Add(Sq(2, 2, 8, 8))(0)))
    End Sub

    <Fact>
    Public Sub ImgExtRec_AttachesTheWindowAsANewFile()
        Att(Pic("ext.png", 100, 100), 0, 0, 10)
        ' The window is the top-left 4.95 units, about 49.5 pixels each way.
        Run("ImgExtRec", "0,5.05", "4.95,10")
        ' The part is written to a new file named "ext" plus 16 digits and attached where the
        ' window was, at the same size.
        Assert.Matches("^ext \d{16}\.png 0,5.05 4.95x4.95$", Desc(Img.Last))
        Assert.Equal(Color.Blue.ToArgb, Px(FileOf(Img.Last), 49, 49))
    End Sub

    <Fact>
    Public Sub ImgFltGeo_RaisesWhatCrossesTheImage()
        ' The second line is added later and lies outside the image, so it would be on top unless
        ' only the crossing line is raised.
        Att(Pic("flt.png", 10, 10), 0, 0, 10)
        Dim hit = Add(New Line(Pt(-5, 5), Pt(5, 5)))(0)
        Add(New Line(Pt(20, 20), Pt(30, 30)))
        Run("ImgFltGeo", "ALL")
        Assert.Equal(hit, Top)
    End Sub

    <Fact>
    Public Sub ImgInfLst_ListsFileSizeDepthAndCorners()
        Att(Pic("inf.png", 30, 20), 1, 2, 3, 2)
        ' A 30x20 file attached at 1,2 as 3x2: corners lower-left, upper-left, upper-right,
        ' lower-right.
        Assert.Matches("INF\s+" & Dir & "\s+inf.png\s+30\s+20\s+32bpp\s+1.00,2.00\s+1.00,4.00\s+4.00,4.00\s+4.00,2.00", Run("ImgInfLst", "ALL"))
    End Sub

    <Fact>
    Public Sub ImgAttFil_AttachesTheListedFilesInARow()
        Dim out = Dlg(Of ImgAttach)("ImgAttFil", Sub(f)
            ' Pressing Attach with nothing filled in gives the "Width Needed" message first.
            Press(f, "Attach")
            Files(f, Pic("att1.png", 20, 10), Pic("att2.jpg", 10, 10))
            C(f, "InsPnt").Text = "5,1"
            C(f, "ImgWid").Text = "4"
            Press(f, "Attach")
        End Sub)
        Assert.StartsWith("2 Image(s) Attached", out)
        Assert.Contains("Image Files and Width Needed!", out)
        ' The 20x10 file at width 4 is 4x2; the second starts right after it at 5 + 4 = 9 and,
        ' being square, is 4x4.
        Assert.Equal({"att1.png 5,1 4x2", "att2.jpg 9,1 4x4"}, Img.Select(AddressOf Desc))
    End Sub

    <Fact>
    Public Sub ImgBndBlk_BindsTheImageIntoPixelRuns_AndQueuesTheInsert()
        Dim fil = Pic("bnd.png", 3, 2, Color.Lime), main As Form = Nothing
        ' The host's main window, which the command brings forward before it queues the insert.
        OnUi(Sub()
                 ' The main window is titled with the active drawing's name, which the command
                 ' looks for before it queues the insert.
                 main = New Form With {.Text = "AutoCAD (stand-in) - [" & Path.GetFileName(Application.DocumentManager.MdiActiveDocument.Name) & "]"}
                 main.Show()
             End Sub)
        Dim out = Dlg(Of ImgBindSng)("ImgBndBlk", Sub(f)
            Press(f, "OK")
            C(f, "SrcFil").Text = fil
            Press(f, "OK")
        End Sub)
        OnUi(Sub() main.Dispose())
        Assert.Contains("Image File Missing!", out)
        ' The 3x2 image becomes runs of equal pixels, one insert each, with the run length as X
        ' scale: row 0 is the red pixel then 2 lime, row 1 (y = -1) is 3 lime.
        Assert.Equal({"0,0 1 ffff0000", "1,0 2 ff00ff00", "0,-1 3 ff00ff00"}, Refs("bnd"))
        ' "-INSERT" is not a command here, so the output shows the queued insert with its block
        ' name, scale option and 1.0.
        Assert.Matches("(?s)Unknown command ""-INSERT"".*""BND"".*""S"".*""1.0""", out)
    End Sub

    <Fact>
    Public Sub ImgBndMul_DefinesABlockPerFile_AndPassesOverTakenNames()
        Dim fils = {Pic("mula.png", 3, 1, Color.Lime), Pic("mulb.bmp", 1, 1)}
        ' The second bind finds both names taken and defines none.
        For Each n In {2, 0}
            Assert.StartsWith(n & " Block(s) Defined", Dlg(Of ImgBindMul)("ImgBndMul", Sub(f)
                Files(f, fils)
                Press(f, "Bind")
            End Sub))
        Next
        Assert.Equal({"0,0 1 ffff0000", "1,0 2 ff00ff00"}, Refs("mula"))
        ' The 1x1 file is just the red pixel, so one insert.
        Assert.Single(Refs("mulb"))
    End Sub

    <Fact>
    Public Sub ImgBatPrc_WritesAProcessedCopyOfEachFile()
        Dim a = Pic("bat1.png", 4, 4, Color.FromArgb(10, 20, 30))
        ' Old copies are removed so that Single below finds only this run's copy.
        For Each old In Directory.GetFiles(Dir, "bat1.*.png") : File.Delete(old) : Next
        Dlg(Of ImgProcessor)("ImgBatPrc", Sub(f)
            Files(f, a)
            CType(C(f, "PrcTyp"), ComboBox).SelectedItem = "Negative"
            Press(f, "Process")
        End Sub)
        Dim copy = Directory.GetFiles(Dir, "bat1.*.png").Single
        ' Negative takes each channel from 255: 10,20,30 gives 245,235,225, and red 255,0,0 gives
        ' cyan.
        Assert.Equal({Color.FromArgb(245, 235, 225).ToArgb, Color.Cyan.ToArgb}, {Px(copy, 2, 2), Px(copy, 0, 0)})
    End Sub

    <Fact>
    Public Sub ImgJoiMul_JoinsTheFilesSideBySideOrStacked()
        Dim fil = Path.Combine(Dir, "joined.png")
        ' For files of 3x2 and 2x4: side by side gives 3 + 2 wide and 4 high; stacked gives 3 wide
        ' and 2 + 4 high.
        For Each d In {"Horizontal 5x4", "Vertical 3x6"}
            Assert.StartsWith("2 Images Joined, " & d.Split(" "c)(1), Dlg(Of ImgJoin)("ImgJoiMul", Sub(f)
                Files(f, Pic("joia.png", 3, 2), Pic("joib.bmp", 2, 4, Color.Yellow))
                CType(C(f, "JoiDir"), ComboBox).SelectedItem = d.Split(" "c)(0)
                C(f, "SavFil").Text = fil
                Press(f, "Join")
            End Sub))
            ' Pixel 4,1 across, or 1,5 stacked, lies inside the yellow second file.
            Assert.Equal(Color.Yellow.ToArgb, If(d.StartsWith("H"), Px(fil, 4, 1), Px(fil, 1, 5)))
        Next
    End Sub

    <Fact>
    Public Sub ImgCatGen_LaysTheFolderImagesOutInRowsWithTheirNames()
        Dim cat = Path.Combine(Dir, "cat")
        If Directory.Exists(cat) Then Directory.Delete(cat, True)
        Directory.CreateDirectory(cat)
        For Each n In {"c.png", "a.bmp", "b.jpg", "notes.txt"}
            ' The text file is skipped, so three images are catalogued.
            File.Copy(Pic(n, 4, 2), Path.Combine(cat, n))
        Next
        Assert.StartsWith("3 Image(s) Catalogued", Dlg(Of ImgCatalog)("ImgCatGen", Sub(f)
            C(f, "SrcDir").Text = cat
            C(f, "ColNum").Text = "2"
            C(f, "CelWid").Text = "8"
            Press(f, "Generate")
        End Sub))
        ' Files are placed in name order, two to a row; the 4x2 images are scaled to cell width 8,
        ' so 8x4, columns at x 0 and 10, the next row at y -10.
        Assert.Equal({"a.bmp 0,0 8x4", "b.jpg 10,0 8x4", "c.png 0,-10 8x4"}, Img.Select(AddressOf Desc))
        ' Each name is written one unit below its image's origin.
        Assert.Equal({"a.bmp 0,-1", "b.jpg 10,-1", "c.png 0,-11"}, All(Of DBText).Select(Function(t) $"{t.TextString} {t.Position.X},{t.Position.Y}"))
    End Sub

    <Fact>
    Public Sub ExpGraFil_WritesTheOutlinesAsSvg()
        Add(New Line(Pt(0, 0), Pt(4, 2)) With {.ColorIndex = 1}, Sq(1, 1, 3, 2), New DBPoint(Pt(9, 9)))
        Dim svg = Path.Combine(Dir, "out.svg")
        File.Delete(svg)
        Answer = Function(f)
                     If Not f.GetType.FullName.Contains("CommonDialog") Then Return False
                     ' The save dialog's empty file-name box gets the path.
                     f.Controls.OfType(Of ComboBox).First(Function(b) b.Text = "").Text = svg
                     Press(f, "Save")
                     Return True
                 End Function
        ' The point is not exported, so only the line and the square count.
        Assert.Contains("2 Object(s) Exported", Run("ExpGraFil", "ALL"))
        ' Y is negated for SVG's downward axis, so 0,0–4,2 becomes 0,0 4,-2. The red line gives
        ' #ff0000, and the square, a closed outline, becomes a polygon with no colour of its own,
        ' written #ffffff.
        Assert.Equal({"<svg xmlns=""http://www.w3.org/2000/svg"" viewBox=""0 -2 4 2"">", "<polyline fill=""none"" stroke=""#ff0000"" points=""0,0 4,-2""/>",
                      "<polygon fill=""none"" stroke=""#ffffff"" points=""1,-1 3,-1 3,-2 1,-2""/>", "</svg>"}, File.ReadAllLines(svg))
    End Sub

    <Fact>
    Public Sub ImgCapIns_AttachesACaptureOfTheScreen()
        Dlg(Of ImgCaptureIns)("ImgCapIns", Sub(f)
            C(f, "InsPnt").Text = "2,3"
            C(f, "ImgWid").Text = "12.8"
            Press(f, "Capture")
        End Sub)
        Dim scr = Screen.PrimaryScreen.Bounds
        ' Width 12.8 and height from the screen's aspect; the file gets a fresh 16-digit name each
        ' run.
        Assert.Matches($"^Capture \d{{16}}\.png 2,3 12.8x{12.8 * scr.Height / scr.Width:0.##}$", Desc(Img.Single))
        Assert.Equal(scr.Width, Img.Single.ImageWidth)
        ' The file is removed, since each run adds a new one.
        File.Delete(FileOf(Img.Single))
    End Sub

    <Fact>
    Public Sub ImgFaxIns_AttachesThePageOfTheFax()
        Dim fax = Pic("fax.tif", 17, 22, Color.White)
        ' PagNum is read as the result, so the first line of the output is its page count.
        Assert.Equal("1", Dlg(Of ImgFax)("ImgFaxIns", Sub(f)
            C(f, "SrcFil").Text = fax
            Press(f, "Insert")
        End Sub, "PagNum").Split(vbLf(0))(0))
        ' The page is written as "fax Page 1.png"; 17x22 pixels at 0.5 unit each gives 8.5x11.
        Assert.Equal("fax Page 1.png 0,0 8.5x11", Desc(Img.Single))
        ' The red pixel still at 0,0 shows the page was not flipped.
        Assert.Equal(Color.Red.ToArgb, Px(FileOf(Img.Single), 0, 0))
    End Sub

    <Fact>
    Public Sub ImgExiEdt_ShowsTheTextTagsOfTheFile_SaveWritesThemIntoIt()
        Dim jpg = Pic("exif.jpg", 8, 8), raw = File.ReadAllBytes(jpg), shown = ""
        ' An EXIF segment after the start of the JPEG, with one tag: ImageDescription "hello".
        Dim app As Byte() = {&HFF, &HE1, 0, 40, 69, 120, 105, 102, 0, 0, 73, 73, 42, 0, 8, 0, 0, 0, 1, 0, 14, 1, 2, 0, 6, 0, 0, 0, 26, 0, 0, 0, 0, 0, 0, 0, 104, 101, 108, 108, 111, 0}
        ' The segment goes in after the 2-byte start-of-image marker.
        File.WriteAllBytes(jpg, raw.Take(2).Concat(app).Concat(raw.Skip(2)).ToArray)
        Dim grd = Function(f As Form) CType(C(f, "TagGrd"), DataGridView)
        Dim out = Dlg(Of ImgExifEditor)("ImgExiEdt", Sub(f)
            C(f, "SrcFil").Text = jpg
            shown = String.Join("|", grd(f).Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value & "=" & r.Cells(1).Value))
            ' Column 1, row 5 is the Artist value.
            grd(f)(1, 5).Value = "Me"
            Press(f, "Save")
        End Sub)
        Assert.Equal("Description=hello|Make=|Model=|Software=|Date Time=|Artist=|Copyright=", shown)
        Assert.StartsWith("Tags Saved", out)
        ' opened again: the kept tag and the new one, read from the file
        Dlg(Of ImgExifEditor)("ImgExiEdt", Sub(f)
            C(f, "SrcFil").Text = jpg
            shown = String.Join("|", grd(f).Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value & "=" & r.Cells(1).Value))
        End Sub)
        ' Reopening reads the file again, so both the kept tag and the saved one come from disk.
        Assert.Equal("Description=hello|Make=|Model=|Software=|Date Time=|Artist=Me|Copyright=", shown)
    End Sub

    <Fact>
    Public Sub ImgMakBlk_LeavesTransparentPixelsOut()
        Att(Pic("mak.png", 4, 4, Color.FromArgb(0, 0, 0, 0)), 0, 0, 4)
        ' Only the red pixel is opaque, so the block holds a single insert at 0,0 of scale 1.
        Run("ImgMakBlk", "0,0", "4,4")
        Assert.Equal({"0,0 1 ffff0000"}, Refs(All(Of BlockReference).Single.Name))
    End Sub

    <Fact>
    Public Sub ImageChoice_NoImages_OneImage_TwoImages_Cancelled()
        ' Each command looks for images before asking anything.
        Assert.Contains("Current Drawing Contains No Images !!!", Run("ImgAliFlt"))
        Run("ImgExtRec")
        ' This notice is seen by the host rather than written to the output.
        Assert.Contains(Seen, Function(s) s.Contains("Current Drawing Contains No Images"))
        Att(Pic("two1.png", 10, 10), 0, 0, 10)
        Assert.Contains("Drawing Contains Only One Image, Selection Automatic.", Run("ImgEraAre", "*Cancel*"))
        Att(Pic("two2.png", 10, 10), 20, 0, 10)
        ' With two images there is no automatic choice.
        Assert.Contains("Select Image:", Run("ImgExtRec", "*Cancel*"))
        Run("ImgAliFlt", "0,0", "10,0", "5,5", "*Cancel*")
        ' Cancelling at any prompt changes neither image.
        Assert.Equal({"two1.png 0,0 10x10", "two2.png 20,0 10x10"}, Img.Select(AddressOf Desc))
    End Sub
End Class
