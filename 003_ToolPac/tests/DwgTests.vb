Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' The drawing-file dialogs (DwgCatGen ... DwgSrcFil) run behind the licence on drawing files the test saves.
Public Class DwgTests
    ''' <summary>
    ''' A folder under Bin holding the drawing files each test writes.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Bin, "DwgTests")

    Public Sub New()
        Fresh()
        ' Every test instance deletes the folder and its contents, so files left by an earlier
        ' test cannot affect the next one.
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
        Directory.CreateDirectory(Dir)
    End Sub

    Private Shared Function P(x As Double, y As Double) As Point3d
        Return New Point3d(x, y, 0)
    End Function

    ' A drawing file in the test folder holding the entities on their layers (made when missing), with a title.
    Private Function Dwg(name As String, title As String, ParamArray ents As (Ent As Entity, Lay As String)()) As String
        ' The file name is built from name, so calling Dwg again with the same name overwrites the
        ' file.
        Dim fil = Path.Combine(Dir, name & ".dwg")
        ' Database(True, True) gives a default drawing, so layer "0" already exists and Has skips
        ' it.
        Using db As New Database(True, True)
            Using tr = db.TransactionManager.StartTransaction()
                Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
                Dim lt = CType(tr.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable)
                For Each e In ents
                    ' The entity is appended to model space before its layer is set; the layer
                    ' record is added first when its name is missing.
                    ms.AppendEntity(e.Ent)
                    If Not lt.Has(e.Lay) Then lt.Add(New LayerTableRecord With {.Name = e.Lay})
                    e.Ent.Layer = e.Lay
                Next
                tr.Commit()
            End Using
            ' The summary info is replaced after the commit through a builder seeded with the
            ' current info, so only Title changes.
            db.SummaryInfo = New DatabaseSummaryInfoBuilder(db.SummaryInfo) With {.Title = title}.ToDatabaseSummaryInfo
            db.SaveAs(fil, DwgVersion.Current)
        End Using
        Return fil
    End Function

    ' The model space entities of a drawing file.
    Private Shared Function Ents(fil As String) As List(Of Entity)
        ' The database is created empty because ReadDwgFile fills it from the file.
        Using db As New Database(False, True)
            db.ReadDwgFile(fil, FileShare.ReadWrite, False, Nothing)
            Using tr = db.TransactionManager.StartTransaction()
                ' Entities come back in model space order, which the tests rely on when they
                ' compare sequences.
                Return CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Entity)).ToList
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Finds a control in the form by its Name; every dialog field below is reached through this.
    ''' </summary>
    Private Shared Function C(f As Form, name As String) As Control
        Return Find(f, Function(x) x.Name = name)
    End Function

    ' Runs the command; its dialog of type T is filled by act (then closed), message boxes get OK. Act runs from the
    ' dialog's own message loop, so the harness still answers the message boxes it opens.
    Private Shared Function Dialog(Of T As Form)(command As String, act As Action(Of Form), ParamArray answers As String()) As String
        ' Done holds the first form of type T that was seen; err carries any failure of act out of
        ' the UI callback.
        Dim done As Form = Nothing, err As Exception = Nothing
        Answer = Function(f)
                     ' Returning False leaves any other form, such as a message box, to the rest
                     ' of the harness.
                     If Not TypeOf f Is T Then Return False
                     If done Is Nothing Then
                         done = f
                         ' Act is posted rather than run inline so that it runs inside the
                         ' dialog's message loop after the answer returns.
                         f.BeginInvoke(Sub()
                                           Try
                                               act(f)
                                           Catch ex As Exception
                                               err = ex
                                           End Try
                                           ' The form is closed even when act throws, so Run can
                                           ' return and the failure can be reported.
                                           f.Close()
                                       End Sub)
                     End If
                     Return True
                 End Function
        Dim out = Run(command, answers)
        ' The command output is the assertion message, which shows why the dialog never opened.
        Assert.True(done IsNot Nothing, out)
        OnUi(Sub() done.Dispose())
        ' The exception is rethrown with its full text, stack included, after the command has
        ' finished.
        If err IsNot Nothing Then Throw New Exception(err.ToString)
        Return out
    End Function

    ' Lists the files in a batch dialog's drawing list, as the list's Add button does.
    Private Shared Sub Files(f As Form, ParamArray fils As String())
        For Each fil In fils
            ' Each file goes into the first cell of a new row of PrcLst.
            CType(C(f, "PrcLst"), DataGridView).Rows.Add(fil)
        Next
    End Sub

    Private Shared Function Status(f As Form) As String()
        ' The fourth cell, index 3, of each PrcLst row holds the status text; Search below reads a
        ' different grid.
        Return CType(C(f, "PrcLst"), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(3).Value)).ToArray
    End Function

    Private Shared Sub Click(f As Form, name As String)
        CType(C(f, name), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub DwgCatGen_OneLinePerDrawing_MissingOnesSkipped()
        ' A title with a comma checks the CSV quoting; a has two entities on two layers, and b has
        ' none and an empty title.
        Dim a = Dwg("a", "Plan, Level 1", (New Line(P(0, 0), P(1, 1)), "WALL"), (New Circle(P(0, 0), Vector3d.ZAxis, 1), "0"))
        Dim b = Dwg("b", "")
        Dim cat = Path.Combine(Dir, "cat.csv")
        Dim st As String() = Nothing
        Dim out = Dialog(Of ToolPac.DwgCatalog)("DwgCatGen",
            Sub(f)
                Files(f, a, b, Path.Combine(Dir, "gone.dwg"))
                C(f, "CatFil").Text = cat
                Click(f, "Accept")
                st = Status(f)
            End Sub)
        ' The missing file is skipped and gets no catalogue line; the other two are catalogued in
        ' list order.
        Assert.Equal({"Cataloged", "Cataloged", "Skipped, Drawing File Missing!"}, st)
        Dim lines = File.ReadAllLines(cat)
        ' The three lines are the header and the two catalogued drawings.
        Assert.Equal(3, lines.Length)
        Assert.StartsWith("Drawing,Folder,Size KB,Modified,Title,", lines(0))
        ' The comma title is quoted and followed by three empty fields.
        Assert.Matches("^a\.dwg,.+,""Plan, Level 1"",,,,1,2,0,2$", lines(1))
        Assert.EndsWith(",1,1,0,0", lines(2))
        Assert.Contains("2 Drawing(s) Cataloged", out)
        ' The catalogue path is stored for the next run.
        Assert.Equal(cat, Reg("DwgCatGen", "CatFil"))
    End Sub

    <Fact>
    Public Sub DwgCmpDet_RevisionsLineUpByHandle_BlankFirstIsTheCurrentDrawing()
        Dim a = Dwg("a", "", (New Line(P(0, 0), P(1, 1)), "0"), (New Line(P(0, 0), P(2, 0)), "0"))
        ' b is a's next revision: the first line moved, the second erased, a circle on a new layer added.
        Dim b = Path.Combine(Dir, "b.dwg"), h As String(), hc = ""
        Using db As New Database(False, True)
            db.ReadDwgFile(a, FileShare.ReadWrite, False, Nothing)
            Using tr = db.TransactionManager.StartTransaction()
                Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
                ' Both entities in a are lines, so casting each to Line holds; their handles are
                ' captured before the edits so the report can be matched by handle.
                Dim ls = ms.Cast(Of ObjectId).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForWrite), Line)).ToArray
                h = ls.Select(Function(l) l.Handle.ToString).ToArray
                ls(0).EndPoint = P(3, 3)
                ls(1).Erase()
                CType(tr.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable).Add(New LayerTableRecord With {.Name = "WALL"})
                Dim cir As New Circle(P(5, 5), Vector3d.ZAxis, 1)
                ms.AppendEntity(cir)
                cir.Layer = "WALL"
                ' The circle handle is read after AppendEntity, once the circle is in the
                ' database.
                hc = cir.Handle.ToString
                tr.Commit()
            End Using
            db.SaveAs(b, DwgVersion.Current)
        End Using
        Dim res As String() = Nothing, msg = ""
        Dim compare = Sub(one As String)
                          Dialog(Of ToolPac.DwgCompDetail)("DwgCmpDet",
                              Sub(f)
                                  C(f, "FilOne").Text = one
                                  C(f, "FilTwo").Text = b
                                  Click(f, "Accept")
                                  res = CType(C(f, "ResLst"), ListBox).Items.Cast(Of String).ToArray
                                  msg = C(f, "ResMsg").Text
                              End Sub)
                      End Sub
        compare(a)
        ' The four differences are the moved line, the erased line, the new WALL layer and the new
        ' circle.
        Assert.Equal("4 Difference(s)", msg)
        Assert.Contains("Changed: Object " & h(0) & " (Line on 0 0,0,0 to 1,1,0 | Line on 0 0,0,0 to 3,3,0)", res)
        Assert.Contains("Only in a.dwg: Object " & h(1) & " (Line on 0 0,0,0 to 2,0,0)", res)
        Assert.Contains("Only in b.dwg: Layer WALL (Color 7)", res)
        ' Objects are described by type, layer and extents, so the unit circle about 5,5 shows as
        ' 4,4,0 to 6,6,0.
        Assert.Contains("Only in b.dwg: Object " & hc & " (Circle on WALL 4,4,0 to 6,6,0)", res)
        ' A blank first file means the current drawing, which is empty after Fresh, so model space
        ' goes from 0 to 2 objects.
        compare("")
        Assert.Contains("Changed: Block *Model_Space (0 Object(s) | 2 Object(s))", res)
    End Sub

    <Fact>
    Public Sub DwgCmpMul_CountsTheDifferencesWithTheCurrentDrawing_ReportListsThem()
        ' The current drawing gets a line and a circle on layer 0.
        Add(New Line(P(0, 0), P(1, 0)), New Circle(P(0, 0), Vector3d.ZAxis, 1))
        ' Same has the same types on the same layers, only in other places and sizes, and comes
        ' out Identical, so geometry is not what is compared here.
        Dim same = Dwg("same", "", (New Line(P(5, 5), P(9, 9)), "0"), (New Circle(P(3, 3), Vector3d.ZAxis, 2), "0"))
        ' Other differs only in the line's layer, which gives a missing line on 0, a WALL layer
        ' and a line on WALL: 3 differences.
        Dim other = Dwg("other", "", (New Line(P(0, 0), P(1, 0)), "WALL"), (New Circle(P(0, 0), Vector3d.ZAxis, 1), "0"))
        Dim rep = Path.Combine(Dir, "rep.txt"), st As String() = Nothing
        Dialog(Of ToolPac.DwgCompMulti)("DwgCmpMul",
            Sub(f)
                Files(f, same, other)
                C(f, "RepFil").Text = rep
                Click(f, "Accept")
                st = Status(f)
            End Sub)
        Assert.Equal({"Identical", "3 Difference(s)"}, st)
        Dim lines = File.ReadAllLines(rep)
        ' The report opens with one summary line per file, in list order.
        Assert.Equal({same & ": Identical", other & ": 3 Difference(s)"}, lines.Take(2))
        ' The indented details are sorted before comparing, so their order in the report is not
        ' fixed by this check.
        Assert.Equal({"    Only in Current: Objects Line on 0 in *Model_Space (1)", "    Only in other.dwg: Layer WALL (Color 7)",
                      "    Only in other.dwg: Objects Line on WALL in *Model_Space (1)"}, lines.Skip(2).OrderBy(Function(l) l))
    End Sub

    <Fact>
    Public Sub DwgEduScn_OnlyOlderAutoCadScans_TheScanFindsTheMarker()
        Assert.Contains("Educational Flag Detection Removed in AutoCAD 2015+", Run("DwgEduScn"))
        ' Reaches the non-public AppVars dictionary that the SystemVariables class in the
        ' Application assembly holds, so PRODUCT and ACADVER can be changed for the test.
        Dim vars = CType(GetType(Application).Assembly.GetType("Autodesk.AutoCAD.ApplicationServices.SystemVariables").GetField("AppVars", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), IDictionary(Of String, Object))
        ' The original values are kept so the Finally block can restore them for later tests.
        Dim was = (vars("PRODUCT"), vars("ACADVER"))
        Try
            ' With a product other than AutoCAD the command reports Not Applicable along with the
            ' product name.
            vars("PRODUCT") = "IntelliCAD"
            Assert.Contains("Not Applicable [IntelliCAD]", Run("DwgEduScn"))
            vars("PRODUCT") = was.Item1
            ' ACADVER is set to a value that lets the scan dialog open.
            vars("ACADVER") = "19.1s"
            Dim edu = Dwg("edu", "", (New DBText With {.TextString = "Produced by an Educational Product"}, "0"))
            Dim st As String() = Nothing
            Dim out = Dialog(Of ToolPac.DwgEduScan)("DwgEduScn",
                Sub(f)
                    Files(f, edu, Dwg("plain", ""))
                    Click(f, "Accept")
                    st = Status(f)
                End Sub)
            ' Only the drawing holding the marker text is flagged; the plain drawing passes.
            Assert.Equal({"Educational Flag Found!", "No Educational Flag"}, st)
            Assert.Contains("1 Educational Drawing(s) Found", out)
        Finally
            vars("PRODUCT") = was.Item1
            vars("ACADVER") = was.Item2
        End Try
    End Sub

    <Fact>
    Public Sub DwgEdtMul_MatchingObjectsTakeTheNewLayerAndColor_BadInputRefused()
        ' In a, a line and a text are on Wall-1 and a circle is on 0; b has only a circle on 0.
        Dim a = Dwg("a", "", (New Line(P(0, 0), P(1, 0)), "Wall-1"), (New DBText With {.TextString = "x"}, "Wall-1"), (New Circle(P(0, 0), Vector3d.ZAxis, 1), "0"))
        Dim b = Dwg("b", "", (New Circle(P(0, 0), Vector3d.ZAxis, 1), "0"))
        ' B's file text is kept so that it can be compared afterwards.
        Dim was = File.ReadAllText(b), st As String() = Nothing
        Dim out = Dialog(Of ToolPac.DwgEditor)("DwgEdtMul",
            Sub(f)
                Files(f, a, b)
                ' A colour of 300 is refused, as the next assertions show.
                C(f, "NewCol").Text = "300"
                Click(f, "Accept")
                ' With the colour cleared and no other new value set, nothing is changed and the
                ' run is refused.
                C(f, "NewCol").Text = ""
                Click(f, "Accept")
                ' The filter wall* matches Wall-1 regardless of case; the circle on 0 is left
                ' alone.
                C(f, "FltLay").Text = "wall*"
                C(f, "NewLay").Text = "NEW"
                C(f, "NewCol").Text = "1"
                Click(f, "Accept")
                st = Status(f)
            End Sub)
        Assert.Contains("Invalid Color Index!", out)
        Assert.Contains("No Change Specified!", out)
        Assert.Equal({"Processed, 2 Object(s) Edited", "Processed, No Objects Matched"}, st)
        ' The unmatched circle keeps ColorIndex 256, which is ByLayer.
        Assert.Equal({"Line NEW 1", "DBText NEW 1", "Circle 0 256"}, Ents(a).Select(Function(e) e.GetType.Name & " " & e.Layer & " " & e.ColorIndex))
        ' A drawing with no match must not be rewritten, so its file text stays the same.
        Assert.Equal(was, File.ReadAllText(b))
    End Sub

    <Fact>
    Public Sub DwgHisDia_ListsTheDrawingsOpened_OpensThemAgain()
        Dim a = Dwg("a", ""), b = Dwg("b", "")
        ' The history is stored as one pipe-separated string in the registry.
        ToolPac.GenRegistry.RegPutValue("ToolPac", "DwgHisDia", "HisLst", b & "|" & Path.Combine(Dir, "gone.dwg"))
        Run("DwgHisDia")
        ' The palette is found among the open forms by its caption.
        Dim pal = System.Windows.Forms.Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "DwgHisDia")
        Dim lst = CType(C(pal, "HisLst"), ListBox), bar = CType(C(pal, "HisBar"), ToolStrip)
        ' Opening a puts it at the top of the list and the history.
        OnUi(Sub() HostStandIn.OpenDocument(a))
        Assert.Equal({a, b, Path.Combine(Dir, "gone.dwg")}, lst.Items.Cast(Of String))
        Assert.Equal(a & "|" & b & "|" & Path.Combine(Dir, "gone.dwg"), Reg("DwgHisDia", "HisLst"))
        ' Selects b and the missing file, then runs Open with both selected.
        Dim out = Output(Sub()
                             lst.SelectedIndex = -1
                             lst.SelectedIndices.Add(1)
                             lst.SelectedIndices.Add(2)
                             bar.Items("HisOpn").PerformClick()
                         End Sub)
        Assert.Equal(b, Application.DocumentManager.MdiActiveDocument.Name)
        Assert.Contains("Drawing File Missing!", out)
        ' Opening b moves it to the top; the missing file drops out of the list and is reported.
        Assert.Equal({b, a}, lst.Items.Cast(Of String))
        OnUi(Sub()
                 lst.SelectedIndex = 1
                 ' Deleting the second entry, a, leaves only b in the stored history.
                 bar.Items("HisDel").PerformClick()
             End Sub)
        Assert.Equal(b, Reg("DwgHisDia", "HisLst"))
    End Sub

    <Fact>
    Public Sub DwgImpFlt_ImportsTheObjectsOfTheTickedLayersAndTypes()
        ' Gives two layers and three entity types, split so that each layer holds objects of more
        ' than one type.
        Dim src = Dwg("src", "", (New Line(P(0, 0), P(1, 0)), "WALL"), (New Circle(P(0, 0), Vector3d.ZAxis, 1), "WALL"), (New Line(P(0, 0), P(0, 1)), "0"), (New DBText With {.TextString = "t"}, "0"))
        Dim res = "", lists As String() = Nothing
        Dialog(Of ToolPac.DwgImpFilter)("DwgImpFlt",
            Sub(f)
                C(f, "SrcFil").Text = src
                Dim typ = CType(C(f, "TypLst"), CheckedListBox)
                ' Both lists start fully ticked and sorted by name, layers first in this array,
                ' then types.
                lists = CType(C(f, "LayLst"), CheckedListBox).CheckedItems.Cast(Of String).Concat(typ.CheckedItems.Cast(Of String)).ToArray
                ' With Line unticked, only the circle on WALL and the text on 0 are imported.
                typ.SetItemChecked(typ.Items.IndexOf("Line"), False)
                Click(f, "Accept")
                res = C(f, "ResMsg").Text
            End Sub)
        Assert.Equal({"0", "WALL", "Circle", "DBText", "Line"}, lists)
        Assert.Equal("2 Object(s) Imported", res)
        Assert.Equal({"Circle WALL", "DBText 0"}, All(Of Entity)().Select(Function(e) e.GetType.Name & " " & e.Layer))
    End Sub

    ' A drawing file with these symbol records (and the table they belong in).
    Private Function Symbols(name As String, table As Func(Of Database, ObjectId), ParamArray recs As SymbolTableRecord()) As String
        Dim fil = Path.Combine(Dir, name & ".dwg")
        Using db As New Database(True, True)
            Using tr = db.TransactionManager.StartTransaction()
                ' Table picks which symbol table of the new drawing the records go into.
                Dim tbl = CType(tr.GetObject(table(db), OpenMode.ForWrite), SymbolTable)
                For Each r In recs
                    tbl.Add(r)
                Next
                tr.Commit()
            End Using
            db.SaveAs(fil, DwgVersion.Current)
        End Using
        Return fil
    End Function

    Private Shared Function Record(Of T As SymbolTableRecord)(table As Func(Of Database, ObjectId), name As String) As T
        Using tr = Db.TransactionManager.StartTransaction()
            ' Looks the record up by name in the current drawing; the SymbolTable indexer throws
            ' when the name is absent, which the view test relies on.
            Return CType(tr.GetObject(CType(tr.GetObject(table(Db), OpenMode.ForRead), SymbolTable)(name), OpenMode.ForRead), T)
        End Using
    End Function

    <Fact>
    Public Sub DwgImpUcs_NamesInUseKeptUnlessReplaced()
        Dim ucs = Function(d As Database) d.UcsTableId
        Dim src = Symbols("src", ucs, New UcsTableRecord With {.Name = "North", .Origin = New Point3d(5, 5, 0)}, New UcsTableRecord With {.Name = "South", .Origin = New Point3d(1, 2, 0)})
        Using tr = Db.TransactionManager.StartTransaction()
            ' The current drawing already has a UCS named South at the origin.
            CType(tr.GetObject(Db.UcsTableId, OpenMode.ForWrite), UcsTable).Add(New UcsTableRecord With {.Name = "South"})
            tr.Commit()
        End Using
        Dim res As New List(Of String)
        Dim import = Sub(replace As Boolean)
                         Dialog(Of ToolPac.DwgImpUCS)("DwgImpUcs",
                             Sub(f)
                                 C(f, "SrcFil").Text = src
                                 CType(C(f, "RepDup"), CheckBox).Checked = replace
                                 Click(f, "Accept")
                                 res.Add(C(f, "ResMsg").Text)
                             End Sub)
                     End Sub
        ' Without replacing, North is imported and South is skipped, so it keeps its origin.
        import(False)
        Assert.Equal(New Point3d(5, 5, 0), Record(Of UcsTableRecord)(ucs, "North").Origin)
        Assert.Equal(Point3d.Origin, Record(Of UcsTableRecord)(ucs, "South").Origin)
        ' With replacing, both are imported again and South takes the source origin 1,2.
        import(True)
        Assert.Equal(New Point3d(1, 2, 0), Record(Of UcsTableRecord)(ucs, "South").Origin)
        ' In the second run nothing is skipped, so North counts as imported again.
        Assert.Equal({"1 Imported, 1 Skipped (Name Used)", "2 Imported, 0 Skipped (Name Used)"}, res)
    End Sub

    <Fact>
    Public Sub DwgImpVue_CopiesTheTickedViews()
        Dim vue = Function(d As Database) d.ViewTableId
        Dim src = Symbols("src", vue, New ViewTableRecord With {.Name = "Front", .CenterPoint = New Point2d(7, 8), .Height = 20}, New ViewTableRecord With {.Name = "Back"})
        Dim res = ""
        Dialog(Of ToolPac.DwgImpView)("DwgImpVue",
            Sub(f)
                C(f, "SrcFil").Text = src
                ' Item 1 is Back; unticking it leaves Front as the only view to copy.
                CType(C(f, "SymLst"), CheckedListBox).SetItemChecked(1, False)
                Click(f, "Accept")
                res = C(f, "ResMsg").Text
            End Sub)
        Assert.Equal("1 Imported, 0 Skipped (Name Used)", res)
        Dim front = Record(Of ViewTableRecord)(vue, "Front")
        Assert.Equal((New Point2d(7, 8), 20.0), (front.CenterPoint, front.Height))
        ' Back was never copied, so looking it up has to throw.
        Assert.ThrowsAny(Of Exception)(Sub() Record(Of ViewTableRecord)(vue, "Back"))
    End Sub

    <Fact>
    Public Sub DwgInsMul_BlocksInARow_OrTheirObjectsWhenExploded()
        Dim a = Dwg("a", "", (New Line(P(0, 0), P(10, 0)), "WALL"))
        Dim b = Dwg("b", "", (New Circle(P(0, 0), Vector3d.ZAxis, 1), "0"))
        ' A file name with a semicolon, a copy of b, is used to check the refused block name.
        Dim bad = Path.Combine(Dir, "x;y.dwg"), st As String() = Nothing
        File.Copy(b, bad)
        Dim insert = Sub(explode As Boolean)
                         Dialog(Of ToolPac.DwgInsMulti)("DwgInsMul",
                             Sub(f)
                                 Files(f, a, bad, b)
                                 C(f, "InsX").Text = "100"
                                 C(f, "InsY").Text = "50"
                                 C(f, "InsGap").Text = "20"
                                 CType(C(f, "InsExp"), CheckBox).Checked = explode
                                 Click(f, "Accept")
                                 st = Status(f)
                             End Sub)
                     End Sub
        insert(False)
        ' The bad name is skipped while the files around it are inserted under their file names.
        Assert.Equal({"Inserted as Block a", "Skipped, Invalid Block Name!", "Inserted as Block b"}, st)
        ' The skipped file takes no place in the row: a sits at 100,50 and b 20 further along at
        ' 120,50.
        Assert.Equal({"a 100,50", "b 120,50"}, All(Of BlockReference)().Select(Function(r) r.Name & " " & r.Position.X & "," & r.Position.Y))
        ' Inserting brings in the WALL layer of a.
        Assert.Equal("WALL", Record(Of LayerTableRecord)(Function(d) d.LayerTableId, "WALL").Name)
        ' The drawing is cleared again so the exploded run starts from empty.
        Fresh()
        insert(True)
        Assert.Empty(All(Of BlockReference)())
        Dim ln = All(Of Line)().Single
        ' Exploded, a's line keeps its length of 10 and its layer, moved by the insertion point
        ' 100,50.
        Assert.Equal({P(100, 50), P(110, 50)}, {ln.StartPoint, ln.EndPoint})
        Assert.Equal("WALL", ln.Layer)
        Assert.Equal(P(120, 50), All(Of Circle)().Single.Center)
    End Sub

    <Fact>
    Public Sub DwgPusObj_CopiesTheSelectionIntoEachDrawing_NoSelectionRefused()
        Dim h = Add(New Line(P(0, 0), P(4, 0)), New Circle(P(1, 1), Vector3d.ZAxis, 3))
        Dim a = Dwg("a", "", (New Line(P(9, 9), P(8, 8)), "0")), b = Dwg("b", "")
        Dim st As String() = Nothing, sel = ""
        Dim out = Dialog(Of ToolPac.DwgPushObjs)("DwgPusObj",
            Sub(f)
                Files(f, a, b)
                ' The first Accept has no selection yet and is refused.
                Click(f, "Accept")
                ' ObjSel takes the Run answer, the two handles, as its selection.
                Click(f, "ObjSel")
                sel = C(f, "ObjMsg").Text
                Click(f, "Accept")
                st = Status(f)
            End Sub, h(0) & " " & h(1))
        Assert.Contains("No Objects Selected!", out)
        Assert.Equal("2 Object(s) Selected", sel)
        Assert.Equal({"Processed, 2 Object(s) Pushed", "Processed, 2 Object(s) Pushed"}, st)
        ' The pushed objects follow the line that was already in a.
        Assert.Equal({"Line", "Line", "Circle"}, Ents(a).Select(Function(e) e.GetType.Name))
        ' In b the circle comes after the line, keeping its radius of 3.
        Assert.Equal(3.0, CType(Ents(b)(1), Circle).Radius)
    End Sub

    <Fact>
    Public Sub DwgQueImp_ImportsWhatLiesInTheWindow_OrCrossesIt()
        Dim a = Dwg("a", "", (New Line(P(1, 1), P(5, 5)), "0"), (New Circle(P(20, 20), Vector3d.ZAxis, 1), "0"), (New Line(P(4, 4), P(12, 4)), "0"))
        Dim st As New List(Of String)
        Dialog(Of ToolPac.DwgQuery)("DwgQueImp",
            Sub(f)
                Files(f, a)
                ' QryPik takes the two Run answers 10,10 and 0,0 as the window corners.
                Click(f, "QryPik")
                ' In window mode only the 1,1 to 5,5 line lies wholly inside.
                Click(f, "Accept")
                st.AddRange(Status(f))
                ' Crossing mode also takes the 4,4 to 12,4 line that crosses the edge, and imports
                ' the first line again.
                CType(C(f, "QryCrs"), CheckBox).Checked = True
                Click(f, "Accept")
                st.AddRange(Status(f))
            End Sub, "10,10", "0,0")
        Assert.Equal({"Processed, 1 Object(s) Imported", "Processed, 2 Object(s) Imported"}, st)
        ' The first line's start 1,1 appears twice, once from each run; the circle at 20,20 is
        ' never imported.
        Assert.Equal({P(1, 1), P(1, 1), P(4, 4)}, All(Of Line)().Select(Function(l) l.StartPoint))
        ' The first corner as it was picked, 10,10, is stored.
        Assert.Equal("10", Reg("DwgQueImp", "QryX1"))
    End Sub

    <Fact>
    Public Sub DwgRenFil_RenamesWithFindReplacePrefix_TakenNamesSkipped()
        ' Checks what happens when a renamed file would take the name of a file that already
        ' exists.
        Dim plan = Dwg("Plan-old", ""), sect = Dwg("Sect-OLD", ""), taken = Dwg("A-Sect-New", "")
        ' A same-named backup file goes with its drawing when it is renamed.
        File.WriteAllText(Path.ChangeExtension(plan, "bak"), "backup")
        Dim st As String() = Nothing, names As String() = Nothing
        Dialog(Of ToolPac.DwgRenFiles)("DwgRenFil",
            Sub(f)
                Files(f, plan, sect)
                C(f, "FndTxt").Text = "old"
                C(f, "RepTxt").Text = "New"
                C(f, "PreTxt").Text = "A-"
                Click(f, "Accept")
                st = Status(f)
                ' The first grid cell is updated to the new path of a renamed row.
                names = CType(C(f, "PrcLst"), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) Path.GetFileName(CStr(r.Cells(0).Value))).ToArray
            End Sub)
        ' Sect-OLD would become A-Sect-New, which is taken, so it keeps its name; this also shows
        ' that old matches OLD regardless of case.
        Assert.Equal({"Renamed from Plan-old.dwg", "Skipped, File Name in Use!"}, st)
        Assert.Equal({"A-Plan-New.dwg", "Sect-OLD.dwg"}, names)
        Assert.Equal({"A-Plan-New.bak", "A-Plan-New.dwg", "A-Sect-New.dwg", "Sect-OLD.dwg"}, Directory.GetFiles(Dir).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub DwgSrcFil_FindsTheWordAndOpensTheChosenResult()
        Dim a = Dwg("a", "", (New DBText With {.TextString = "Main PUMP 2"}, "0")), b = Dwg("b", "", (New DBText With {.TextString = "valve"}, "0"))
        Dim res As String() = Nothing
        Dim out = Dialog(Of ToolPac.DwgSearch)("DwgSrcFil",
            Sub(f)
                ' Searching with no string and no drawings listed is refused.
                Click(f, "StartStop")
                For Each fil In {a, b}
                    CType(C(f, "PrcGrd"), DataGridView).Rows.Add(fil)
                Next
                ' The lower-case word matches "Main PUMP 2" in a but nothing in b.
                C(f, "SrcStr").Text = "pump"
                Click(f, "StartStop")
                Dim lst = CType(C(f, "SrcRes"), ListBox)
                res = lst.Items.Cast(Of String).ToArray
                lst.SelectedIndex = 0
                ' the details show an afternoon time with its marker
                File.SetLastWriteTime(a, New Date(2024, 5, 1, 15, 30, 0))
                Dim cul = Threading.Thread.CurrentThread.CurrentCulture
                ' The culture is set around the click so the time is written with the AM/PM form,
                ' and is restored afterwards.
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                Click(f, "ShoDet")
                Threading.Thread.CurrentThread.CurrentCulture = cul
                ' With OpnExi ticked, Cancel opens the selected result, so a becomes the active
                ' document.
                CType(C(f, "OpnExi"), CheckBox).Checked = True
                Click(f, "Cancel")
            End Sub)
        Assert.Contains("No Search String Specified", out)
        Assert.Contains(Seen, Function(s) s.StartsWith("Drawing Details") AndAlso s.Contains("3:30:00 PM Time:"))
        Assert.Equal({a}, res)
        Assert.Equal(a, Application.DocumentManager.MdiActiveDocument.Name)
    End Sub

    ' Runs a search for word over the drawings listed; gives the matches and the status of each row.
    Private Function Search(word As String, ParamArray fils As String()) As (Res As String(), St As String())
        Dim res As String() = Nothing, st As String() = Nothing
        Dialog(Of ToolPac.DwgSearch)("DwgSrcFil",
            Sub(f)
                Dim grd = CType(C(f, "PrcGrd"), DataGridView)
                For Each fil In fils
                    grd.Rows.Add(fil)
                Next
                ' SrcMle is ticked for every search made through this helper.
                CType(C(f, "SrcMle"), CheckBox).Checked = True
                C(f, "SrcStr").Text = word
                Click(f, "StartStop")
                res = CType(C(f, "SrcRes"), ListBox).Items.Cast(Of String).ToArray
                ' In this grid the status is read from the second cell, index 1.
                st = grd.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)).ToArray
                Click(f, "Cancel")
            End Sub)
        Return (res, st)
    End Function

    <Fact>
    Public Sub DwgSrcFil_ADamagedDrawingIsSkipped_TheNextOneSearched()
        Dim bad = Path.Combine(Dir, "bad.dwg")
        ' A text file with a drawing extension cannot be read as a drawing.
        File.WriteAllText(bad, "not a drawing")
        Dim b = Dwg("b", "", (New DBText With {.TextString = "pump"}, "0"))
        Dim r = Search("pump", bad, b)
        Assert.Equal({b}, r.Res)
        ' The unreadable file is skipped with a read error, and the search goes on to find the
        ' word in b.
        Assert.Equal({"Skipped, Drawing Read Error!", "Search word(s) found in drawing."}, r.St)
    End Sub

End Class
