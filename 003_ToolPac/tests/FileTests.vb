Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' The drawing file commands (backups, opening, recovering, purging, saving, closing and converting drawings)
' on drawing files each test writes in a folder of its own.
Public Class FileTests
    Implements IDisposable
    ''' <summary>
    ''' Each instance gets its own folder under the temp path, named by a new GUID in "N" form, so
    ''' the drawings, backups and lock files of one test never meet those of another.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "FileTests", Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Fresh runs before the folder exists, so nothing it resets can touch this test's files.
    ''' </summary>
    Public Sub New()
        Fresh()
        Directory.CreateDirectory(Dir)
    End Sub

    ''' <summary>
    ''' Deletes the folder recursively, together with everything the command under test wrote into
    ''' it: .bak, .dwl and converted files included.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    ' A drawing file in the test's folder holding the entities.
    Private Function Dwg(name As String, ParamArray ents As Entity()) As String
        ' The drawing is built in a Database with default contents and no document. The entities
        ' go into model space and are committed before SaveAs, so the file holds exactly these
        ' entities, or none when none are given. The name may hold a subfolder such as
        ' "old/c.dwg", which must already exist.
        Dim fil = Path.Combine(Dir, name)
        Using d As New Database(True, True)
            Using tr = d.TransactionManager.StartTransaction()
                Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(d), OpenMode.ForWrite), BlockTableRecord)
                For Each e In ents
                    ms.AppendEntity(e)
                    tr.AddNewlyCreatedDBObject(e, True)
                Next
                tr.Commit()
            End Using
            d.SaveAs(fil, DwgVersion.Current)
        End Using
        Return fil
    End Function

    ' The entity count of a drawing file's model space.
    Private Function Count(fil As String) As Integer
        ' Reads the file into an empty Database with FileShare.Read and counts every object id in
        ' model space. This lets a drawing saved by a command be checked without opening it as a
        ' document.
        Using d As New Database(False, True)
            d.ReadDwgFile(fil, FileShare.Read, False, Nothing)
            Using tr = d.TransactionManager.StartTransaction()
                Return CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(d), OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).Count
            End Using
        End Using
    End Function

    Private Sub Open(ParamArray files As String())
        ' Opens each path on the UI thread, in the order given.
        OnUi(Sub() Array.ForEach(files, AddressOf HostStandIn.OpenDocument))
    End Sub

    ' Closes the drawings of earlier tests: only the active one stays open.
    Private Sub Only()
        OnUi(Sub()
                 ' Docs is a list copy, so closing documents inside the loop does not change the
                 ' collection being walked. Changes in the closed drawings are discarded. Counts
                 ' such as "2 of 3" rest on this: the one drawing left plus those the test opens.
                 For Each d In Docs.Where(Function(x) x IsNot Application.DocumentManager.MdiActiveDocument)
                     d.CloseAndDiscard()
                 Next
             End Sub)
    End Sub

    Private ReadOnly Property Docs As List(Of Document)
        Get
            ' Builds a new list on every read, so each use sees the documents open at that moment.
            Return Application.DocumentManager.Cast(Of Document).ToList
        End Get
    End Property

    Private ReadOnly Property Active As String
        Get
            Return Application.DocumentManager.MdiActiveDocument.Name
        End Get
    End Property

    ' Answers the file dialog by typing the names, the folder dialog with its start folder.
    Private Function Pick(typed As String) As Func(Of Form, Boolean)
        Return Function(f)
                   ' Only forms whose type name contains "CommonDialog" are claimed; any other
                   ' form gets False.
                   If Not f.GetType.FullName.Contains("CommonDialog") Then Return False
                   ' The first combo box with empty text takes the typed value. Nothing leaves it
                   ' empty, so a folder dialog is accepted as it opened. If no box is empty,
                   ' nothing is typed and the dialog is still confirmed.
                   Dim box = f.Controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.Text = "")
                   If box IsNot Nothing Then box.Text = typed
                   ' Both captions are given: "Open" for a file dialog, "OK" for a folder dialog.
                   Press(f, "Open", "OK")
                   Return True
               End Function
    End Function

    ' Answers the dialog of type T: act fills it, then OK, pressed once the harness's timer is free to answer a
    ' message the dialog raises (the dialog is left alone until then).
    Private Function Fill(Of T As Form)(act As Action(Of Form)) As Func(Of Form, Boolean)
        ' busy is captured by the returned function and shared by all its calls while that handler
        ' stays set.
        Dim busy = False
        Return Function(f)
                   If TypeOf f IsNot T Then Return False
                   ' While a press is queued, later calls claim the dialog without filling it
                   ' again. Once the press has run, a dialog still open after refused input is
                   ' filled again on the next call; the tries counters in the tests count these
                   ' fills.
                   If busy Then Return True
                   busy = True
                   act(f)
                   ' BeginInvoke queues OK on the dialog's own message loop, so this handler
                   ' returns first and a message box raised by OK can be answered separately.
                   f.BeginInvoke(Sub()
                                     Press(f, "OK")
                                     busy = False
                                 End Sub)
                   Return True
               End Function
    End Function

    <Fact>
    Public Sub DwgBakCur_CopiesTheDrawingToItsBak_NotOneNeverSaved()
        ' The current drawing has no file yet, so the first run refuses. Once a is opened and
        ' current, its backup lies beside it with the .bak extension and the same content.
        Dim a = Dwg("a.dwg", New Line(Point3d.Origin, New Point3d(1, 0, 0)))
        Assert.Contains("DS> Drawing Not Saved, No Backup Created!", Run("DwgBakCur"))
        Open(a)
        Assert.Contains("DS> Backup Created: " & Path.ChangeExtension(a, ".bak"), Run("DwgBakCur"))
        Assert.Equal(File.ReadAllText(a), File.ReadAllText(Path.ChangeExtension(a, ".bak")))
    End Sub

    <Fact>
    Public Sub DwgBakAll_BacksUpEachOpenDrawingThatHasAFile()
        ' After Only, one drawing without a file is open; adding a and b makes three, of which two
        ' have a file, hence "2 of 3".
        Only()
        Open(Dwg("a.dwg"), Dwg("b.dwg"))
        Assert.Contains("DS> 2 of 3 Drawing(s) Backed Up!", Run("DwgBakAll"))
        Assert.Equal({"a.bak", "b.bak"}, Directory.GetFiles(Dir, "*.bak").Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub DwgBakFol_BacksUpTheDrawingsOfThePickedFolder()
        ' b exists only on disk and c.txt is not a drawing. The count of 2 shows that the folder's
        ' drawings are backed up whether open or not, and other files are passed over. The folder
        ' dialog is accepted at its start folder, which the message shows to be Dir.
        Open(Dwg("a.dwg"))
        Dwg("b.dwg")
        File.WriteAllText(Path.Combine(Dir, "c.txt"), "")
        Answer = Pick(Nothing)
        Assert.Contains("DS> 2 Drawing(s) Backed Up In " & Dir, Run("DwgBakFol"))
        Assert.Equal({"a.bak", "b.bak"}, Directory.GetFiles(Dir, "*.bak").Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub DwgOpnBak_OpensACopyOfThePickedBackup()
        Dim a = Dwg("a.dwg", New Line(Point3d.Origin, New Point3d(1, 0, 0)), New Line(Point3d.Origin, New Point3d(0, 1, 0)))
        File.Copy(a, Path.Combine(Dir, "a.bak"))
        Open(a)
        ' No dialog answer is set up yet, so this run leaves a as the current drawing.
        Run("DwgOpnBak")
        Assert.Equal(a, Active)
        Answer = Pick("a.bak")
        Run("DwgOpnBak")
        ' The picked a.bak opens as a copy named a-Bak.dwg in the same folder, holding both lines
        ' of a.
        Assert.Equal(Path.Combine(Dir, "a-Bak.dwg"), Active)
        Assert.Equal(2, All(Of Line).Count)
    End Sub

    <Fact>
    Public Sub DwgOpnFil_OpensTheDrawingsSelected_LastOneCurrent_NoneSelectedIsRefused()
        Directory.CreateDirectory(Path.Combine(Dir, "old"))
        Dim a = Dwg("a.dwg"), b = Dwg("b.dwg"), c = Dwg("c.dwg"), oldC = Dwg("old/c.dwg")
        ' a drawing of the same name open from another folder is not the one made current
        Open(oldC, a)
        ' The first fill only records the list, so OK is pressed with nothing selected and
        ' refused; the second fill selects both listed files.
        Dim listed As String() = Nothing, tries = 0
        Answer = Fill(Of ToolPac.DwgOpen)(Sub(f)
                                              Dim lst = CType(Find(f, Function(x) x.Name = "FilLst"), ListBox)
                                              listed = lst.Items.Cast(Of String).ToArray
                                              tries += 1
                                              If tries = 1 Then Return
                                              lst.SetSelected(0, True)
                                              lst.SetSelected(1, True)
                                          End Sub)
        Run("DwgOpnFil")
        Assert.Contains(Seen, Function(s) s.Contains("No Drawings Selected"))
        ' a is already open and is left out. c.dwg is still listed although old/c.dwg is open, so
        ' open drawings are matched by full path, not by file name.
        Assert.Equal({"b.dwg", "c.dwg"}, listed)
        ' The last selected file becomes current, and it is the one in Dir, not old/c.dwg.
        Assert.Equal(c, Active)
        Assert.Contains(b, Docs.Select(Function(d) d.Name))
    End Sub

    <Fact>
    Public Sub DwgOpnNxt_OpensTheNextDrawingOfTheFolder_RoundFromTheLast()
        Dim a = Dwg("a.dwg"), b = Dwg("b.dwg"), c = Dwg("c.dwg")
        Open(b)
        ' Drawings are taken in name order: from b the next is c, and from c, the last, the
        ' command wraps round to a.
        Run("DwgOpnNxt")
        Assert.Equal(c, Active)
        Run("DwgOpnNxt")
        Assert.Equal(a, Active)
    End Sub

    <Fact>
    Public Sub DwgOpnPrv_MakesAnOpenDrawingCurrent_NeedsASavedDrawingAndAnother()
        Assert.Contains("DS> Drawing Not Saved, No Folder To Browse!", Run("DwgOpnPrv"))
        Dim a = Dwg("a.dwg"), b = Dwg("b.dwg")
        Open(a, b)
        ' b, opened last, is current. The run makes a current without opening another document, so
        ' the count is unchanged.
        Dim was = Docs.Count
        Run("DwgOpnPrv")
        Assert.Equal(a, Active)
        Assert.Equal(was, Docs.Count)
        ' b stays open but its file is gone. The refusal shows that the other drawing is looked
        ' for among the folder's files.
        File.Delete(b)
        Assert.Contains("DS> No Other Drawing In Folder!", Run("DwgOpnPrv"))
    End Sub

    <Fact>
    Public Sub DwgRecFil_RewritesWhatCanBeRead_KeepsTheOldAsBak_OpensIt()
        Dim a = Dwg("a.dwg", New Line(Point3d.Origin, New Point3d(1, 0, 0)))
        ' Text appended after the saved data damages a, while bad.dwg is not a drawing at all.
        File.AppendAllText(a, "[Autodesk.AutoCAD.DatabaseServices.Bogus 7FFF]" & vbLf & "junk" & vbLf)
        Dim bad = Path.Combine(Dir, "bad.dwg")
        File.WriteAllText(bad, "not a drawing")
        Answer = Pick(bad)
        Assert.Contains("DS> Unable To Recover " & bad, Run("DwgRecFil"))
        ' A failed recovery leaves the picked file as it was.
        Assert.Equal("not a drawing", File.ReadAllText(bad))
        Answer = Pick(a)
        ' a is rewritten without the appended text, and the damaged file is kept as a.bak. The
        ' recovered drawing is then opened, holding its single line.
        Assert.Contains("DS> Drawing Recovered: " & a, Run("DwgRecFil"))
        Assert.DoesNotContain("Bogus", File.ReadAllText(a))
        Assert.Contains("Bogus", File.ReadAllText(Path.ChangeExtension(a, ".bak")))
        Assert.Equal(a, Active)
        Assert.Single(All(Of Line))
    End Sub

    <Fact>
    Public Sub DwgPurBak_DeletesTheTickedKinds_InSubfoldersWhenAsked_NotInAMissingFolder()
        Directory.CreateDirectory(Path.Combine(Dir, "sub"))
        ' One .bak at top level, one in sub, one .sv$ and one drawing.
        For Each n In {"x.bak", "y.sv$", "sub/z.bak", "k.dwg"}
            File.WriteAllText(Path.Combine(Dir, n), "")
        Next
        Dim tries = 0
        Answer = Fill(Of ToolPac.DwgPurgeBak)(Sub(f)
                                                  tries += 1
                                                  ' The first fill names a missing folder, which is
                                                  ' refused. The second names Dir with subfolders
                                                  ' ticked, so x.bak and sub/z.bak are deleted (2 in
                                                  ' all), while y.sv$ and k.dwg stay.
                                                  Find(f, Function(x) x.Name = "FolPth").Text = If(tries = 1, Path.Combine(Dir, "none"), Dir)
                                                  CType(Find(f, Function(x) x.Name = "SubFol"), CheckBox).Checked = True
                                              End Sub)
        Run("DwgPurBak")
        Assert.Contains(Seen, Function(s) s.Contains("Folder Not Found!"))
        Assert.Contains(Seen, Function(s) s.Contains("2 File(s) Purged!"))
        Assert.Equal({"k.dwg", "y.sv$"}, Directory.GetFiles(Dir, "*", SearchOption.AllDirectories).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        ' The subfolder choice is kept in the settings under the command's name.
        Assert.Equal("True", Reg("DwgPurBak", "SubFol"))
    End Sub

    <Fact>
    Public Sub DwgPurDwl_DeletesLeftLocks_NotThoseOfOpenDrawings()
        Dim a = Dwg("a.dwg")
        ' a.dwl belongs to the open drawing a; b.dwl and b.dwl2 belong to a drawing that is not
        ' open.
        For Each n In {"a.dwl", "b.dwl", "b.dwl2"}
            File.WriteAllText(Path.Combine(Dir, n), "")
        Next
        Open(a)
        ' Without a folder answer the first run deletes nothing, so all three lock files remain.
        Run("DwgPurDwl")
        Assert.Equal(3, Directory.GetFiles(Dir, "*.dwl*").Length)
        Answer = Pick(Nothing)
        ' The second run removes the two lock files of b and keeps a.dwl, whose drawing is open.
        Assert.Contains("DS> 2 Lock File(s) Purged!", Run("DwgPurDwl"))
        Assert.Equal({Path.Combine(Dir, "a.dwl")}, Directory.GetFiles(Dir, "*.dwl*"))
    End Sub

    <Fact>
    Public Sub DwgSavAll_SavesTheDrawingsThatHaveAFile()
        Only()
        Dim a = Dwg("a.dwg")
        Open(a)
        ' The circle goes into a, the current drawing. The untitled drawing left by Only has no
        ' file, hence "1 of 2", and the saved a holds one entity.
        Add(New Circle(Point3d.Origin, Vector3d.ZAxis, 2))
        Assert.Contains("DS> 1 of 2 Drawing(s) Saved!", Run("DwgSavAll"))
        Assert.Equal(1, Count(a))
    End Sub

    <Fact>
    Public Sub DwgSavMul_SavesTheTickedDrawingsThatHaveAFile()
        Only()
        Dim a = Dwg("a.dwg"), b = Dwg("b.dwg")
        Open(a)
        Add(New Circle(Point3d.Origin, Vector3d.ZAxis, 2))
        Open(b)
        Add(New Circle(Point3d.Origin, Vector3d.ZAxis, 2))
        Dim listed As String() = Nothing
        ' Only drawings with a file are listed, in opening order, so index 1 is b. Unticking it
        ' leaves b unsaved, and its file still holds no entity.
        Answer = Fill(Of ToolPac.DwgSaveClose)(Sub(f)
                                                   Dim lst = CType(Find(f, Function(x) x.Name = "DwgLst"), CheckedListBox)
                                                   listed = lst.Items.Cast(Of String).ToArray
                                                   lst.SetItemChecked(1, False)
                                               End Sub)
        Assert.Contains("DS> 1 Drawing(s) Saved!", Run("DwgSavMul"))
        Assert.Equal({a, b}, listed)
        Assert.Equal(1, Count(a))
        Assert.Equal(0, Count(b))
    End Sub

    <Fact>
    Public Sub DwgClsMul_ClosesTheTickedDrawings_SavingThoseWithAFile_OrDroppingChanges()
        Only()
        ' untitled is the name of the one drawing left by Only, captured before a and b are
        ' opened.
        Dim untitled = Active, a = Dwg("a.dwg"), b = Dwg("b.dwg")
        Open(a)
        Add(New Circle(Point3d.Origin, Vector3d.ZAxis, 2))
        Open(b)
        Dim listed As String() = Nothing
        ' This fill only records the list and leaves the ticks as the dialog sets them.
        Answer = Fill(Of ToolPac.DwgSaveClose)(Sub(f) listed = CType(Find(f, Function(x) x.Name = "DwgLst"), CheckedListBox).Items.Cast(Of String).ToArray)
        Assert.Contains("DS> 1 Drawing(s) Closed!", Run("DwgClsMul"))
        ' b, opened last and current, is not listed. Of the two listed drawings only a is closed,
        ' saved with its circle (count 1); the untitled one, having no file to save to, stays
        ' open.
        Assert.Equal({untitled, a}, listed)
        Assert.Equal({untitled, b}, Docs.Select(Function(d) d.Name))
        Assert.Equal(1, Count(a))
        ' With saving of changes turned off, the second run closes the untitled drawing without
        ' saving it, leaving only b.
        Answer = Fill(Of ToolPac.DwgSaveClose)(Sub(f) CType(Find(f, Function(x) x.Name = "SavChg"), CheckBox).Checked = False)
        Assert.Contains("DS> 1 Drawing(s) Closed!", Run("DwgClsMul"))
        Assert.Equal({b}, Docs.Select(Function(d) d.Name))
    End Sub

    <Fact>
    Public Sub DwgCnvFil_SavesThePickedDrawingsInTheChosenFormat_SkipsLockedOnes()
        Dim a = Dwg("a.dwg", New Line(Point3d.Origin, New Point3d(1, 0, 0))), b = Dwg("b.dwg")
        File.WriteAllText(Path.ChangeExtension(b, ".dwl"), "")
        ' Both paths are typed into one box, each in double quotes, to pick two files at once.
        Answer = Pick("""" & a & """ """ & b & """")
        ' Cancelling at the format prompt converts nothing, so no backup appears.
        Run("DwgCnvFil", "*Cancel*")
        Assert.False(File.Exists(Path.ChangeExtension(a, ".bak")))
        ' "1" chooses the first listed format, 2000. b is skipped because a .dwl lies beside it,
        ' so 1 of 2 is converted.
        Dim out = Run("DwgCnvFil", "1")
        Assert.Contains("1. 2000", out)
        Assert.Contains("DS> Skipped, Drawing Lock Found: " & b, out)
        Assert.Contains("DS> 1 of 2 Drawing(s) Converted To 2000!", out)
        Using d As New Database(False, True)
            d.ReadDwgFile(a, FileShare.Read, False, Nothing)
            ' AC1015 is the file version of the 2000 format. The line of a and its backup survive
            ' the conversion.
            Assert.Equal(DwgVersion.AC1015, d.OriginalFileVersion)
        End Using
        Assert.Equal(1, Count(a))
        Assert.True(File.Exists(Path.ChangeExtension(a, ".bak")))
    End Sub

End Class
