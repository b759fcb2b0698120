Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' The General commands (GenAidDel ... GenVarEdt) and the plug-in's lisp functions, run behind the licence.
Public Class GeneralTests

    ''' <summary>
    ''' Fresh runs before each test. Files go to Bin or to a temp folder the test makes and deletes
    ''' itself.
    ''' </summary>
    Public Sub New()
        Fresh()
    End Sub

    ' Registers the application names and adds lines carrying data of the given ones.
    Private Shared Function Tagged(ParamArray apps As String()) As String()
        ' Each name is registered before use, since XData may only name a registered application.
        ' Distinct and the Has check keep a repeated name, as in "SURV", "SURV", from being added
        ' twice.
        Using tr = Db.TransactionManager.StartTransaction()
            Dim tbl = CType(tr.GetObject(Db.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            For Each a In apps.Distinct
                Dim r As New RegAppTableRecord With {.Name = a}
                If Not tbl.Has(a) Then tbl.Add(r) : tr.AddNewlyCreatedDBObject(r, True)
            Next
            tr.Commit()
        End Using
        ' One line is added per argument, duplicates included. Each carries the name (code 1001)
        ' and the string "v" (code 1000), and the handles Add returns come back in argument order.
        Return Add(apps.Select(Function(a) New Line(Point3d.Origin, New Point3d(1, 0, 0)) With {.XData = New ResultBuffer(New TypedValue(1001, a), New TypedValue(1000, "v"))}).ToArray)
    End Function

    Private Shared Function Apps() As List(Of String)
        Using tr = Db.TransactionManager.StartTransaction()
            ' Names in table order, which the assertions show as ACAD first, then the added names.
            Return CType(tr.GetObject(Db.RegAppTableId, OpenMode.ForRead), RegAppTable).Cast(Of ObjectId).Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), RegAppTableRecord).Name).ToList
        End Using
    End Function

    ' Answers the dialog of type T: act fills it, then OK is pressed once the harness is free to answer a message it raises.
    Private Shared Sub Dialog(Of T As Form)(act As Action(Of Form))
        ' busy is shared by the calls of the handler set here. While OK is queued, later calls
        ' claim the dialog without acting. A dialog that stays open after a refused OK is filled
        ' again, which the tries counters rely on.
        Dim busy = False
        Answer = Function(f)
            If TypeOf f IsNot T Then Return False
            If busy Then Return True
            busy = True
            act(f)
            ' OK is queued on the dialog's message loop, so the handler returns before the press
            ' runs.
            f.BeginInvoke(Sub()
                Press(f, "OK")
                busy = False
            End Sub)
            Return True
        End Function
    End Sub

    <Fact>
    Public Sub GenAidLst_ListsEachIdWithItsObjects()
        ' SURV tags two lines, GIS one, and ACAD none, which makes three ids in all.
        Tagged("SURV", "SURV", "GIS")
        Dim out = Run("GenAidLst")
        Assert.Contains("DS> SURV [2 Object(s)]", out)
        Assert.Contains("DS> GIS [1 Object(s)]", out)
        Assert.Contains("DS> ACAD [0 Object(s)]", out)
        Assert.Contains("DS> 3 Application Id(s)", out)
    End Sub

    <Fact>
    Public Sub GenAidDel_DeletesTheTickedIdAndItsData()
        Dim h = Tagged("SURV", "GIS")
        Dialog(Of ToolPac.AppIdDelete)(Sub(f)
            Dim lst = CType(Find(f, Function(c) c.Name = "AppLst"), CheckedListBox)
            ' The list is sorted by name, with each id's object count in brackets, so index 1 is
            ' SURV.
            Assert.Equal({"GIS [1]", "SURV [1]"}, lst.Items.Cast(Of String))
            lst.SetItemChecked(1, True)
        End Sub)
        Dim out = Run("GenAidDel")
        Assert.Contains("DS> Application Id Deleted: SURV", out)
        Assert.Equal({"ACAD", "GIS"}, Apps())
        ' Lines come in creation order: the SURV line has lost its XData entirely, while the GIS
        ' line keeps its data.
        Assert.Equal({Nothing, "GIS"}, All(Of Line).Select(Function(l) If(l.XData Is Nothing, Nothing, CStr(l.XData.AsArray(0).Value))))
    End Sub

    <Fact>
    Public Sub GenAidRen_RenamesTheIdAndTheDataFollows()
        Tagged("SURV")
        Dialog(Of ToolPac.AppIdRename)(Sub(f)
            CType(Find(f, Function(c) c.Name = "AppLst"), ListBox).SelectedItem = "SURV"
            Find(f, Function(c) c.Name = "NewNam").Text = "SURVEY"
        End Sub)
        Run("GenAidRen")
        Assert.Equal({"ACAD", "SURVEY"}, Apps())
        ' The first XData value follows the new name, and the string "v" is untouched.
        Assert.Equal({"SURVEY", "v"}, All(Of Line).Single.XData.AsArray.Select(Function(v) CStr(v.Value)))
    End Sub

    ' The last line the host wrote: a lisp function's result.
    Private Shared Function Last(out As String) As String
        ' Empty lines are dropped before the last is taken, so a trailing newline does not hide
        ' the result; Trim removes the surrounding spaces.
        Return out.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Last.Trim
    End Function

    ' Answers the file dialog by typing the name.
    Private Shared Sub Pick(typed As String)
        Answer = Function(f)
            If Not f.GetType.FullName.Contains("CommonDialog") Then Return False
            ' First throws if no combo box is empty; the typed name fills the first empty one.
            f.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "").Text = typed
            Press(f, "Open", "OK")
            Return True
        End Function
    End Sub

    <Fact>
    Public Sub GenPtsImp_APointForEachLine_OthersSkipped()
        Dim fil = Path.Combine(Bin, "pts.txt")
        ' Accepted lines: "1,2,3" and "4 5", the latter taking z 0, so comma or space both
        ' separate the values and z is optional. Skipped lines: "P1,7,8" and "1,2,3,4", making
        ' two; the empty line counts as neither.
        File.WriteAllLines(fil, {"1,2,3", "4 5", "", "P1,7,8", "1,2,3,4"})
        Pick(fil)
        Dim out = Run("GenPtsImp")
        Assert.Contains("DS> 2 Point(s) Imported, 2 Line(s) Skipped", out)
        Assert.Equal({New Point3d(1, 2, 3), New Point3d(4, 5, 0)}, All(Of DBPoint).Select(Function(p) p.Position))
    End Sub

    <Fact>
    Public Sub GenPtsExp_WritesEachPointInTheDrawingsPlaces()
        ' The Line is not a point and is not written; only the two DBPoints are.
        Add(New DBPoint(New Point3d(1, 2, 3)), New Line, New DBPoint(New Point3d(-4.5, 0.25, 0)))
        Dim fil = Path.Combine(Bin, "out.txt")
        Dialog(Of ToolPac.PntExport)(Sub(f)
            Find(f, Function(c) c.Name = "OutFil").Text = fil
            ' Index 1 of the delimiter list gives tab-separated values, each with four decimals,
            ' as the expected lines show.
            CType(Find(f, Function(c) c.Name = "DelCbo"), ComboBox).SelectedIndex = 1
        End Sub)
        Assert.Contains("DS> 2 Point(s) Exported", Run("GenPtsExp"))
        Assert.Equal({"1.0000" & vbTab & "2.0000" & vbTab & "3.0000", "-4.5000" & vbTab & "0.2500" & vbTab & "0.0000"}, File.ReadAllLines(fil))
        ' The output path is kept in the settings under the command's name.
        Assert.Equal(fil, Reg("GenPtsExp", "OutFil"))
    End Sub

    <Fact>
    Public Sub Lisp_LoadedEchoFontsAndTextEdit()
        Assert.Equal("T", Last(Run("(dstp_loaded)")))
        Dim out = Run("(dstp_echoline ""Hello there"")")
        Assert.Contains("Hello there", out)
        Assert.Equal("T", Last(out))
        ' A number is echoed too, and the extra argument does not make the call fail.
        Assert.Contains("12.5", Run("(dstp_echoline 12.5 ""ignored"")"))
        ' The list holds the name of the first installed font family, in double quotes.
        Assert.Contains("""" & Drawing.FontFamily.Families(0).Name & """", Run("(dstp_getfonts)"))
        ' the text editor: the edited text comes back on OK, nothing on Cancel
        Dialog(Of ToolPac.GenTextEdit)(Sub(f)
            Assert.Equal("old", Find(f, Function(c) c.Name = "TxtBox").Text)
            Find(f, Function(c) c.Name = "TxtBox").Text = "new text"
        End Sub)
        ' The edited text comes back as a lisp string, wrapped in double quotes.
        Assert.Equal("""new text""", Last(Run("(dstp_textedit ""old"")")))
        Answer = Function(f) False
        Assert.Equal("""""", Last(Run("(dstp_textedit ""old"")")))
        ' a call without its argument fails
        Assert.Contains("Unhandled exception: System.NullReferenceException", Run("(dstp_echoline)"))
    End Sub

    <Fact>
    Public Sub Lisp_FileAndFolderPickers_HelpWithoutItsFile()
        Dim fil = Path.Combine(Bin, "pick.txt")
        File.WriteAllText(fil, "x")
        Pick(fil)
        ' The result is the quoted path of a list file. Its first line is the number of files
        ' picked, followed by each path.
        Dim lst = Last(Run("(dstp_getfilem ""Pick Files"" ""txt"")")).Trim(""""c)
        Assert.Equal({"1", fil}, File.ReadAllLines(lst))
        Answer = Function(f) False
        ' nil as the filter argument is accepted; with the dialog unanswered, the result is the
        ' empty string.
        Assert.Equal("""""", Last(Run("(dstp_getfilem ""Pick Files"" nil ""txt"")")))
        Answer = Function(f)
            Press(f, "OK")
            Return True
        End Function
        ' Pressing OK at once returns the start folder given, without a trailing slash, in quotes.
        Assert.Contains("""" & Bin.TrimEnd("/"c) & """", Run("(dstp_getfolder ""Pick Folder"" """ & Bin.TrimEnd("/"c) & """)"))
        Dim hlp = Run("(dstp_showhelp ""layers.htm"")")
        ' A missing help file is reported, yet the call still returns T.
        Assert.Contains("DS> Help file not found", hlp)
        Assert.Equal("T", Last(hlp))
    End Sub

    <Fact>
    Public Sub GenLtpScl_SetsBothScales_RefusesANonNumber()
        Dim tries = 0
        Dialog(Of ToolPac.LtypeScale)(Sub(f)
            tries += 1
            ' The first fill checks that the current LTSCALE shows "1" and enters "abc", which is
            ' refused. The second fill enters 2.5, and both drawing values are then set.
            If tries = 1 Then Assert.Equal("1", Find(f, Function(c) c.Name = "LtsVal").Text)
            Find(f, Function(c) c.Name = "LtsVal").Text = If(tries = 1, "abc", "2.5")
            Find(f, Function(c) c.Name = "CelVal").Text = "0.5"
        End Sub)
        Dim out = Run("GenLtpScl")
        Assert.Contains(Seen, Function(t) t.Contains("Scales Must Be Numbers Above Zero!"))
        Assert.Contains("DS> LTSCALE: 2.5  CELTSCALE: 0.5", out)
        Assert.Equal({2.5, 0.5}, {Db.Ltscale, Db.Celtscale})
    End Sub

    ' Adds the linetypes to the drawing.
    Private Shared Sub Ltypes(ParamArray names As String())
        ' Each name must be new to the table, as Add is called without a Has check.
        Using tr = Db.TransactionManager.StartTransaction()
            Dim tbl = CType(tr.GetObject(Db.LinetypeTableId, OpenMode.ForWrite), LinetypeTable)
            For Each n In names
                Dim r As New LinetypeTableRecord With {.Name = n}
                tbl.Add(r)
                tr.AddNewlyCreatedDBObject(r, True)
            Next
            tr.Commit()
        End Using
    End Sub

    <Fact>
    Public Sub GenLinLeg_ALineAndNameForEachCheckedLinetype()
        Ltypes("DASHED", "HIDDEN")
        Dialog(Of ToolPac.LtypeLegend)(Sub(f)
            Dim lst = CType(Find(f, Function(c) c.Name = "LtpLst"), CheckedListBox)
            ' Continuous is listed first. Unticking it leaves DASHED and HIDDEN to draw.
            Assert.Equal({"Continuous", "DASHED", "HIDDEN"}, lst.Items.Cast(Of String))
            lst.SetItemChecked(0, False)
            Find(f, Function(c) c.Name = "LinLen").Text = "20"
        End Sub)
        Run("GenLinLeg", "100,50")
        ' Worked example: from 100,50 each line runs LinLen 20 to the right, ending at x 120. The
        ' next row is 10 lower, at y 40, in list order.
        Assert.Equal({("DASHED", New Point3d(100, 50, 0), New Point3d(120, 50, 0)), ("HIDDEN", New Point3d(100, 40, 0), New Point3d(120, 40, 0))},
                     All(Of Line).Select(Function(l) (l.Linetype, l.StartPoint, l.EndPoint)))
        ' Each name is placed 2.5 past its line's end, at x 122.5, on that line's y.
        Assert.Equal({("DASHED", New Point3d(122.5, 50, 0)), ("HIDDEN", New Point3d(122.5, 40, 0))}, All(Of DBText).Select(Function(t) (t.TextString, t.Position)))
    End Sub

    <Fact>
    Public Sub GenLtpMgr_CountsUsers_SetsCurrent_DeletesOnlyUnused()
        Ltypes("DASHED", "HIDDEN")
        Add(New Line With {.Linetype = "DASHED"})
        Dim items As String() = Nothing, busy = False
        ' This handler does all its clicking in one BeginInvoke. busy is never reset, so the
        ' manager is scripted once and later calls only claim it.
        Answer = Function(f)
            If TypeOf f IsNot ToolPac.LtypeManager Then Return False
            If busy Then Return True
            busy = True
            f.BeginInvoke(Sub()
                Dim lst = CType(Find(f, Function(c) c.Name = "LtpLst"), ListBox)
                For Each n In {"DASHED", "HIDDEN"}
                    ' DASHED is used by the added line and is refused; HIDDEN is unused and
                    ' deleted.
                    lst.SelectedIndex = lst.FindString(n)
                    CType(Find(f, Function(c) c.Name = "LtpDel"), Button).PerformClick()
                Next
                lst.SelectedIndex = lst.FindString("DASHED")
                CType(Find(f, Function(c) c.Name = "LtpCur"), Button).PerformClick()
                ' The items are read after the current linetype is set: each name with its user
                ' count in brackets, and a star after the current one.
                items = lst.Items.Cast(Of String).ToArray
                Press(f, "Close")
            End Sub)
            Return True
        End Function
        Dim out = Run("GenLtpMgr")
        Assert.Contains("DS> Linetype Deleted: HIDDEN", out)
        Assert.Contains(Seen, Function(t) t.Contains("Linetype In Use: DASHED"))
        Assert.Equal({"ByBlock [0]", "ByLayer [0]", "Continuous [1]", "DASHED [1] *"}, items)
    End Sub

    <Fact>
    Public Sub GenDwgNot_KeepsTheNotesWithTheDrawing()
        Dialog(Of ToolPac.GenDwgNotes)(Sub(f) Find(f, Function(c) c.Name = "TxtBox").Text = "Check the levels")
        Run("GenDwgNot")
        ' The notes end up as the Comments of the drawing's summary info.
        Assert.Equal("Check the levels", New DatabaseSummaryInfoBuilder(Db.SummaryInfo).Comments)
    End Sub

    <Fact>
    Public Sub GenVarEdt_OnThisHostVersionSendsTheHostsOwnDialog()
        ' ACADVER is 24.1: the host's SYSVDLG is sent, which the stand-in does not have.
        Dim out = Run("GenVarEdt")
        Assert.Contains("Command: _.SYSVDLG", out)
        Assert.Contains("Unknown command ""SYSVDLG""", out)
        ' Seen stays empty: the command hands over to the host command instead of showing a form
        ' of its own.
        Assert.Empty(Seen)
    End Sub

    <Fact>
    Public Sub Mistakes_NothingTicked_NoFile_DialogCancelled()
        Tagged("SURV", "GIS")
        ' The first fill does nothing, so OK is pressed with nothing ticked and refused. On the
        ' second call act presses Cancel, and nothing is deleted.
        Dim tries = 0
        Dialog(Of ToolPac.AppIdDelete)(Sub(f)
            tries += 1
            If tries = 2 Then Press(f, "Cancel")
        End Sub)
        Run("GenAidDel")
        Assert.Contains(Seen, Function(t) t.Contains("No Application Id Selected!"))
        tries = 0
        ' The export works the same way: the first OK, with no output file, is refused with "Point
        ' File Missing!", and the second call cancels.
        Dialog(Of ToolPac.PntExport)(Sub(f)
            tries += 1
            If tries = 2 Then Press(f, "Cancel")
        End Sub)
        Assert.DoesNotContain("Exported", Run("GenPtsExp"))
        Assert.Contains(Seen, Function(t) t.Contains("Point File Missing!"))
        ' A handler that claims no form leaves the import file dialog unanswered, so no point is
        ' added.
        Answer = Function(f) False
        Assert.DoesNotContain("Imported", Run("GenPtsImp"))
        Assert.Empty(All(Of DBPoint))
    End Sub

    Private Shared Sub Later(Of T As Form)(act As Action(Of Form))
        Answer = Function(f)
            If TypeOf f IsNot T Then Return False
            ' Tag marks a form already scripted. act runs once, queued on the form's message loop,
            ' and must press the form's buttons itself; later calls for the same form only claim
            ' it.
            If f.Tag Is Nothing Then f.Tag = act : f.BeginInvoke(Sub() act(f))
            Return True
        End Function
    End Sub

    <Fact>
    Public Sub GenQuiKey_KeysKeptInSettings()
        Later(Of ToolPac.QuickKeys)(Sub(f)
            Dim g = CType(f.Controls(0), DataGridView)
            ' The same grid is edited again after the first OK, and OK is pressed a second time.
            ' The result, one saved key (ll for LINE), shows that neither LL nor x, whose command
            ' is empty, was kept.
            g.Rows.Add("ll", "LINE") : g.Rows.Add("LL", "LIST") : Press(f, "OK")
            g.Rows.RemoveAt(1) : g.Rows.Add("x", "") : Press(f, "OK")
        End Sub)
        Assert.Contains("DS> 1 Quick Key(s) Saved", Run("GenQuiKey"))
        Assert.Equal({"LINE", Nothing}, {Reg("GenQuiKey", "ll"), Reg("GenQuiKey", "x")})
    End Sub

    <Fact>
    Public Sub GenPltFil_RenamesAndDeletes()
        Dim dir = Directory.CreateDirectory(Path.GetTempPath & Guid.NewGuid.ToString).FullName
        For Each n In {"a.plt", "b.pdf", "c.txt", "d.dwf"} : File.WriteAllText(dir & "/" & n, n) : Next
        Later(Of ToolPac.PlotFileMgr)(Sub(f)
            Find(f, Function(c) c.Name = "PltDir").Text = dir
            Dim lst = CType(Find(f, Function(c) c.Name = "FilLst"), ListBox)
            ' Rename with nothing selected is refused with "Select One Plot File".
            Press(f, "Rename")
            ' The first entry, a.plt, is renamed p.plt. The entry then at index 1 is deleted, and
            ' the remaining files show it was d.dwf; c.txt is left as it was.
            lst.SelectedIndex = 0 : Find(f, Function(c) c.Name = "NewNam").Text = "p.plt" : Press(f, "Rename")
            lst.SelectedIndex = 1 : Press(f, "Delete") : Press(f, "Close")
        End Sub)
        Run("GenPltFil")
        Assert.Contains(Seen, Function(t) t.Contains("Select One Plot File"))
        Assert.Equal({"b.pdf", "c.txt", "p.plt"}, Directory.GetFiles(dir).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub GenPltMrg_DrawingPerRow()
        Dim dir = Directory.CreateDirectory(Path.GetTempPath & Guid.NewGuid.ToString).FullName, dat = dir & "/d.csv"
        ' The header names the fields NO and Title. The empty row is skipped and row "2" has no
        ' Title, so two drawings are written.
        File.WriteAllLines(dat, {"NO,Title", "1,Plan", "", "2"})
        ' Angle-bracketed names in the text refer to header fields. The attribute's tag "no" is
        ' lower case, yet it is filled from NO.
        Dim t As New DBText With {.TextString = "Sheet <NO>: <Title>"}, a As New AttributeReference With {.Tag = "no"}
        Dim br As New BlockReference(Point3d.Origin, CType(Db.BlockTableId.GetObject(OpenMode.ForRead), BlockTable)("*Paper_Space"))
        Add(br, t)
        ' The attribute is appended in a second transaction, once br is in the drawing.
        Using tr = Db.TransactionManager.StartTransaction()
            CType(tr.GetObject(br.ObjectId, OpenMode.ForWrite), BlockReference).AttributeCollection.AppendAttribute(a)
            tr.AddNewlyCreatedDBObject(a, True) : tr.Commit()
        End Using
        Dialog(Of ToolPac.PlotMailMerge)(Sub(f)
            Find(f, Function(c) c.Name = "DatFil").Text = dat
            Find(f, Function(c) c.Name = "OutDir").Text = dir
        End Sub)
        Assert.Contains("DS> 2 Merged Drawing(s) Written", Run("GenPltMrg"))
        ' Output files are sorted by name. Row 1 gives "1|Sheet 1: Plan"; row 2 gives "2|Sheet 2:
        ' " with the missing Title left empty.
        Assert.Equal({"1|Sheet 1: Plan", "2|Sheet 2: "}, Directory.GetFiles(dir, "*.dwg").OrderBy(Function(n) n).Select(Function(fil)
            Using d As New Database(False, True), tr = d.TransactionManager.StartTransaction()
                ' Each written drawing is read back and looked up by the source objects' handles.
                ' This works only if the merged copies keep those handles, and each result joins
                ' the attribute value and the text.
                d.ReadDwgFile(fil, FileShare.Read, True, "")
                ' Both objects are read as DBText, the type AttributeReference derives from.
                Return String.Join("|", {a, t}.Select(Function(o) CType(tr.GetObject(d.GetObjectId(False, o.Handle, 0), OpenMode.ForRead), DBText).TextString))
            End Using
        End Function))
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub GenVarEdt_BeforeVersion19()
        Dim v = CType(GetType(Autodesk.AutoCAD.ApplicationServices.SystemVariables).GetField("AppVars", CType(40, Reflection.BindingFlags)).GetValue(Nothing), Collections.IDictionary)
        ' ACADVER is set to 18.2s so the command takes its path for versions before 19 and shows
        ' VariableEdit. Finally restores 24.1s, the value the other tests expect.
        v("ACADVER") = "18.2s"
        Try
            Later(Of ToolPac.VariableEdit)(Sub(f)
                Dim g = CType(f.Controls(0), DataGridView)
                ' The LUPREC row is found by its first cell, and its value cell is edited through
                ' the editing control, as typed input would be.
                g.CurrentCell = g.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells(0).Value = "LUPREC").Cells(1)
                g.BeginEdit(True) : g.EditingControl.Text = "2" : g.EndEdit() : Press(f, "Close")
            End Sub)
            Run("GenVarEdt")
            ' The value reads back as a Short, 2S.
            Assert.Equal(2S, Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("LUPREC"))
        Finally
            v("ACADVER") = "24.1s"
        End Try
    End Sub

End Class
