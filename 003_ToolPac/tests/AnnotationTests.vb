Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' The annotation commands behind the licence: text read, changed, counted, copied and placed.
Public Class AnnotationTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each Fact, so Fresh runs before every test and
    ''' no test sees what another left behind.
    ''' </summary>
    Public Sub New()
        Fresh()
    End Sub

    ''' <summary>
    ''' Every point lies at Z=0, so Point3d equality checks in the tests hold only for geometry
    ''' drawn flat.
    ''' </summary>
    Private Shared Function P(x As Double, y As Double) As Point3d
        Return New Point3d(x, y, 0)
    End Function

    ''' <summary>
    ''' Height 1 and a location at the origin by default keep positions and extents in the tests
    ''' easy to predict.
    ''' </summary>
    Private Shared Function M(s As String, Optional x As Double = 0, Optional y As Double = 0) As MText
        Return New MText With {.Contents = s, .Location = P(x, y), .TextHeight = 1}
    End Function

    Private Shared Function D(s As String, Optional x As Double = 0, Optional y As Double = 0) As DBText
        Return New DBText With {.TextString = s, .Position = P(x, y), .Height = 1}
    End Function

    ''' <summary>
    ''' Only entities that HasText accepts are kept, in the order All returns them, so the expected
    ''' arrays also fix the order of the objects. The expected value "x\Py" shows that MText comes
    ''' back with its paragraph codes.
    ''' </summary>
    Private Shared Function Txt() As List(Of String)
        Return All(Of Entity)().Where(Function(e) ToolPac.HasText(e)).Select(Function(e) ToolPac.GetText(e, True)).ToList
    End Function

    ''' <summary>
    ''' Gives Nothing, not an empty string, when the clipboard holds no text, so an equality check
    ''' fails instead of passing on empty text.
    ''' </summary>
    Private Shared Function Clip() As String
        Dim s As String = Nothing
        OnUi(Sub() s = If(Clipboard.ContainsText, Clipboard.GetText, Nothing))
        Return s
    End Function

    ''' <summary>
    ''' Looks a control up by its Name, such as "TxtBox" or "OK", through Find.
    ''' </summary>
    Private Shared Function C(f As Control, name As String) As Control
        Return Find(f, Function(x) x.Name = name)
    End Function

    ' Runs a command whose dialog gets the fields ("Name=value": text, ticks or number), then OK; Cancel after.
    Private Shared Function Dlg(command As String, fields As String(), ParamArray answers As String()) As String
        ' n counts the calls that reached the dialog on top. pressed records that OK has been
        ' queued, so later forms can be told apart from the first one.
        Dim n = 0, pressed = False
        Answer = Function(f)
            ' Any form other than the last visible modal one is answered with True and left alone,
            ' so only the dialog on top is filled in.
            If f IsNot Application.OpenForms.Cast(Of Form).Last(Function(o) o.Modal AndAlso o.Visible) Then Return True
            n += 1
            If n = 1 Then
                ' The split is limited to two parts, so an "=" inside the value is kept. For
                ' example, "NotTxt=a=b" puts "a=b" in the NotTxt box.
                For Each kv In fields.Select(Function(s) s.Split({"="c}, 2))
                    Dim ctl = C(f, kv(0))
                    ' Late binding converts the string to the property's type. For example, "2"
                    ' becomes a Decimal for a NumericUpDown and "False" becomes a Boolean for
                    ' Checked.
                    CallByName(ctl, If(TypeOf ctl Is TextBox, "Text", If(TypeOf ctl Is NumericUpDown, "Value", "Checked")), CallType.Let, kv(1))
                Next
                ' OK after this tick, so the ticks can answer a message it shows
                f.BeginInvoke(New Action(Sub()
                                             ' pressed is set before OK is pressed, so a form that
                                             ' OK opens arrives with pressed already true and is
                                             ' cancelled.
                                             pressed = True
                                             Press(f, "OK")
                                         End Sub))
            ElseIf pressed Then
                ' A second dialog or message after OK gets Cancel, so the command cannot hang
                ' waiting for it.
                Press(f, "Cancel")
            End If
            Return True
        End Function
        Dim out = Run(command, answers)
        ' The command output is the failure message, so a dialog that never appeared shows what
        ' the command printed instead.
        Assert.True(n > 0, out)
        Return out
    End Function

    <Fact>
    Public Sub AnnAliSeg_AlongTheSegment()
        ' The line is vertical at X=10, so aligning the text to it should give a rotation of π/2,
        ' compared to 6 decimals.
        Dim h = Add(M("A"), New Line(P(10, 0), P(10, 10)))
        Run("AnnAliSeg", h(0), h(1) & " 10,7")
        Assert.Equal(Math.PI / 2, All(Of MText)()(0).Rotation, 6)
    End Sub

    <Fact>
    Public Sub AnnCpyClp_InPickOrder()
        Dim h = Add(M("one"), D("two"))
        ' The handles are picked as "two" and then "one", and the clipboard keeps that pick order,
        ' with CRLF after each text.
        Assert.Contains("copied to windows clipboard", Run("AnnCpyClp", h(1), h(0), ""))
        Assert.Equal("two" & vbCrLf & "one" & vbCrLf, Clip())
    End Sub

    <Fact>
    Public Sub AnnChgCas_TitleCase()
        ' Title capitalises the first letter of each word. The keyword is expected to be
        ' remembered under StrCas.
        Run("AnnChgCas", Add(M("hello big world"))(0), "Title")
        Assert.Equal({"Hello Big World"}, Txt())
        Assert.Equal("Title", Reg("AnnChgCas", "StrCas"))
    End Sub

    <Fact>
    Public Sub AnnChgTxt_InTheDialog()
        ' The "\P" in the MText shows as CRLF in the dialog box, and the CRLF typed back is stored
        ' as "\P".
        Dim h = Add(M("a\Pb")), was = ""
        Answer = Function(f)
            was = C(f, "TxtBox").Text
            C(f, "TxtBox").Text = "x" & vbCrLf & "y"
            Press(f, "OK")
            Return True
        End Function
        Run("AnnChgTxt", h(0))
        Assert.Equal("a" & vbCrLf & "b", was)
        Assert.Equal({"x\Py"}, Txt())
    End Sub

    <Fact>
    Public Sub AnnCntOcc_AnnCntWrd_IgnoreCase()
        ' Counting ignores case, so "a" and "A" make A 2, "b" appears twice and "c" once, which
        ' gives 3 distinct words. \s+ allows any column spacing.
        Dim h = String.Join(" ", Add(M("a b A"), D("c b")))
        Assert.Matches("A\s+2\s+B\s+2\s+C\s+1", Run("AnnCntOcc", h))
        Assert.Contains("Total of 3 words", Run("AnnCntWrd", h))
    End Sub

    <Fact>
    Public Sub AnnFndLin_LinesToMatches()
        ' The pattern "A.1" matches "A-1" and "AB1" but not "B-2". The two lines should end at
        ' those texts, (5,5) and (3,1), sorted by X.
        Dim h = Add(M("A-1", 5, 5), M("B-2", 9, 9), D("AB1", 3, 1))
        Run("AnnFndLin", String.Join(" ", h), "A.1", "0,0")
        Assert.Equal({P(3, 1), P(5, 5)}, All(Of Line).Select(Function(l) l.EndPoint).OrderBy(Function(e) e.X))
    End Sub

    <Fact>
    Public Sub AnnHndCpy_AnnHndPst_RoundTrip()
        Dim h = Add(M("first"), D("second"), New MLeader With {.MText = M("third")})
        Assert.Contains("(6) Annotation Objects Copied", Run("AnnHndCpy", "Normal", String.Join(" ", h)))
        Dim s = Clip()
        ' The clipboard header is the decimal value of the hexadecimal handle between asterisks.
        ' For example, handle "1F" gives "*31*".
        Assert.StartsWith("*" & Convert.ToInt64(h(0), 16) & "*" & vbCrLf & "first" & vbCrLf, s)
        ' Putting a CRLF inside an edited text should paste back as an MText paragraph break,
        ' giving "one\Ptwo".
        OnUi(Sub() Clipboard.SetText(s.Replace("first", "one" & vbCrLf & "two").Replace("second", "2nd").Replace("third", "3rd")))
        Assert.Contains("(0) Errors", Run("AnnHndPst"))
        Assert.Equal({"one\Ptwo", "2nd", "3rd"}, Txt())
    End Sub

    <Fact>
    Public Sub AnnIncCpy_CopiesUntilCancel()
        ' After the base point 0,0, each pick places a copy with the number raised by one, giving
        ' 8 at 10,0 and 9 at 20,0, until *Cancel* ends the loop.
        Run("AnnIncCpy", Add(M("7"))(0) & " 0,0", "10,0", "20,0", "*Cancel*")
        Assert.Equal({"7", "8", "9"}, Txt())
        Assert.Equal(P(20, 0), All(Of MText)()(2).Location)
    End Sub

    <Fact>
    Public Sub AnnNumCnv_FeetToArchitectural()
        ' Option 3 turns 3.5 feet into 3 feet and 0.5×12 = 6 inches.
        Run("AnnNumCnv", Add(M("W 3.5"))(0), "3")
        Assert.Equal({"W 3'-6"""}, Txt())
    End Sub

    <Fact>
    Public Sub AnnNumDec_OnlyWithAPoint()
        ' With Yes, only "12.5" has a point, so it becomes "12.50" and the bare 7 is left as it
        ' is.
        Run("AnnNumDec", Add(M("12.5' 7 x"))(0), "2", "Yes")
        Assert.Equal({"12.50' 7 x"}, Txt())
    End Sub

    <Fact>
    Public Sub AnnNumEva_CopiesTheField()
        Dim h = Add(M("2 4 x"), M("9"))
        ' The numbers taken are 2, 4 and 9, and "x" is skipped: count 3, sum 15, average 5. The
        ' keyword mAx picks 9 for the clipboard.
        Assert.Contains("Cnt:[3], Sum:[15], Avg:[5], Min:[2], mAx:[9]", Run("AnnNumEva", h(0) & " " & h(1), "mAx"))
        Assert.Equal("9", Clip())
    End Sub

    <Fact>
    Public Sub AnnNumFac_Multiplies()
        ' The answers are operator *, factor 2.5 and 1 decimal: 10 × 2.5 = 25, written as "25.0".
        Run("AnnNumFac", Add(M("L=10 x"))(0), "*", "2.5", "1")
        Assert.Equal({"L=25.0 x"}, Txt())
    End Sub

    <Fact>
    Public Sub AnnPreSuf_WrapsTheText()
        Dim h = Add(M("12"), M("A"))
        Run("AnnPreSuf", h(0) & " " & h(1), "(", ")")
        Assert.Equal({"(12)", "(A)"}, Txt())
    End Sub

    <Fact>
    Public Sub AnnRedAlo_TextOnly()
        Dim h = Add(M("hello"), New Line(P(0, 0), P(1, 1)))
        Assert.DoesNotContain("does not appear", Run("AnnRedAlo", h(0)))
        Assert.Contains("does not appear to be an annotation", Run("AnnRedAlo", h(1)))
    End Sub

    <Fact>
    Public Sub AnnRotIns_AboutOwnPosition()
        ' One object of each text-bearing kind is rotated by 90°, that is π/2 radians. The
        ' dimension's text is read through SupExtDimension.Mtext.
        Dim h = Add(D("a", 3, 4), M("b", 7, 1), New AlignedDimension(P(0, 0), P(10, 0), P(5, 3), "", ObjectId.Null), New MLeader With {.MText = M("c", 9, 9)})
        Run("AnnRotIns", String.Join(" ", h), "90")
        Assert.Equal(Math.PI / 2, All(Of DBText)()(0).Rotation, 6)
        Assert.Equal(Math.PI / 2, All(Of MText)()(0).Rotation, 6)
        Assert.Equal(Math.PI / 2, All(Of MLeader)()(0).MText.Rotation, 6)
        Assert.Equal(Math.PI / 2, ToolPac.SupExtDimension.Mtext(All(Of AlignedDimension)()(0)).Rotation, 6)
    End Sub

    <Fact>
    Public Sub AnnBakMsk_MTextAndLeader()
        Dim h = Add(M("a"), New MLeader With {.MText = M("b")}, D("c"))
        ' DBText is expected to be left unmasked, so only the MText and the leader are counted.
        Assert.Contains("DS> 2 Object(s) Masked", Dlg("AnnBakMsk", {"UseBkg=False", "ScaFac=2"}, String.Join(" ", h)))
        Assert.All({All(Of MText)()(0), All(Of MLeader)()(0).MText}, Sub(t) Assert.True(t.BackgroundFill AndAlso Not t.UseBackgroundColor AndAlso t.BackgroundScaleFactor = 2))
    End Sub

    <Fact>
    Public Sub AnnIncFil_NumbersInTurn()
        Dim h = Add(M("x"), M("y"), New Line(P(0, 0), P(1, 0)), D("z"))
        ' Start 5 and step 2 go to y, then x, then z, giving 5, 7 and 9. The line only prints a
        ' message and uses no number, so 11 is stored as the next start.
        Assert.Contains("Object Has No Text", Dlg("AnnIncFil", {"PreStr=P-", "StaVal=5", "IncVal=2"}, h(1), h(0), h(2), h(3), ""))
        Assert.Equal({"P-7", "P-5", "P-9"}, Txt())
        Assert.Equal("11", Reg("AnnIncFil", "StaVal"))
    End Sub

    <Fact>
    Public Sub AnnSurAdd_RectangleAndCircle()
        Dim h = Add(D("ROOM", 2, 3))
        Dim ext = All(Of DBText)()(0).GeometricExtents
        ' The rectangle's vertex 0 is the lower-left corner of the text extents offset by 0.5, and
        ' vertex 2 is the upper-right corner.
        Assert.Contains("DS> 1 Text(s) Surrounded", Dlg("AnnSurAdd", {"OffDis=0.5"}, h(0)))
        Dim pl = All(Of Polyline)().Single
        Assert.Equal(P(ext.MinPoint.X - 0.5, ext.MinPoint.Y - 0.5), pl.GetPoint3dAt(0))
        Assert.Equal(P(ext.MaxPoint.X + 0.5, ext.MaxPoint.Y + 0.5), pl.GetPoint3dAt(2))
        Dlg("AnnSurAdd", {"ShpCir=True", "OffDis=1"}, h(0))
        ' The circle's radius is half the diagonal of the extents plus the offset.
        Assert.Equal(ext.MinPoint.DistanceTo(ext.MaxPoint) / 2 + 1, All(Of Circle)().Single.Radius, 6)
    End Sub

    Private Shared Function FindReplace(find As String, rep As String, matchCase As Boolean) As String
        Dim msg = ""
        Answer = Function(f)
            C(f, "FndTxt").Text = find : C(f, "RepTxt").Text = rep
            CType(C(f, "MatCas"), CheckBox).Checked = matchCase
            Press(f, "Replace All")
            ' The result message is read before Close, while the form still exists.
            msg = C(f, "ResMsg").Text
            Press(f, "Close")
            Return True
        End Function
        Run("AnnFndRep")
        Return msg
    End Function

    <Fact>
    Public Sub AnnFndRep_CaseOrNot()
        Add(M("Pump A"), D("pump b"), M("valve"))
        ' Without match case, "PUMP" finds "Pump" and "pump". With it, "b" is found only in "Fan
        ' b", so 1 object changes.
        Assert.Equal("2 Object(s) Changed", FindReplace("PUMP", "Fan", False))
        Assert.Equal({"Fan A", "Fan b", "valve"}, Txt())
        Assert.Equal("1 Object(s) Changed", FindReplace("b", "B", True))
        Assert.Equal({"Fan A", "Fan B", "valve"}, Txt())
    End Sub

    <Fact>
    Public Sub AnnEdtMul_WritesEditedRows()
        Dim h = Add(M("one"), D("two"))
        Answer = Function(f)
            Press(f, "Select")
            Dim g = CType(C(f, "TxtGrd"), DataGridView)
            ' Row 1 is the second text selected, "two", and cell 1 of that row is taken as its
            ' text.
            g.Rows(1).Cells(1).Value = "2"
            Press(f, "OK")
            Return True
        End Function
        Run("AnnEdtMul", h(0) & " " & h(1))
        Assert.Equal({"one", "2"}, Txt())
    End Sub

    <Fact>
    Public Sub AnnGenNot_NumberedNotes()
        ' The blank line is dropped and surrounding spaces are trimmed. The notes are numbered
        ' under a heading and remembered joined by "|".
        Dlg("AnnGenNot", {"NotTxt=Verify sizes." & vbCrLf & vbCrLf & " Do not scale. ", "TxtHgt=3"}, "4,5")
        Dim t = All(Of MText)().Single
        Assert.Equal("GENERAL NOTES\P1. Verify sizes.\P2. Do not scale.", t.Contents)
        Assert.Equal(P(4, 5), t.Location)
        Assert.Equal(3, t.TextHeight)
        Assert.Equal("Verify sizes.|Do not scale.", Reg("AnnGenNot", "NotTxt"))
    End Sub

    <Fact>
    Public Sub AnnNumWrd_SpellsNumbers()
        Dim h = Add(M("QTY 21 AT 1205 x 2.5"), M("-7 and 3000000"))
        Dlg("AnnNumWrd", {"UprCas=False"}, h(0) & " " & h(1))
        ' The decimal 2.5 stays as it is, and a leading "-" is spelled "minus".
        Assert.Equal({"QTY twenty-one AT one thousand two hundred five x 2.5", "minus seven and three million"}, Txt())
    End Sub

    <Fact>
    Public Sub AnnKeyNot_KeyAndLegend()
        Run("AnnKeyNot")
        Dim pal = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "AnnKeyNot")
        Dim g = CType(C(pal, "KeyGrd"), DataGridView)
        OnUi(Sub()
        g.Rows.Clear()
        g.Rows.Add("1", "Paint") : g.Rows.Add("2", "Seal")
        ' The current cell is on row 1, so KeyIns should place key "2", while the legend lists
        ' both rows.
        g.CurrentCell = g.Rows(1).Cells(0)
             End Sub)
        For Each b In {"KeyIns 5,5", "KeyLeg 0,0"}
            Autodesk.AutoCAD.EditorInput.PromptInput.Append(b.Split(" "c)(1))
            ' Each point is queued as input before its button is clicked, so the button's point
            ' prompt reads it.
            Output(Sub() CType(C(pal, b.Split(" "c)(0)), Button).PerformClick())
        Next
        OnUi(Sub() pal.Hide())
        Assert.Equal({"2", "1 Paint\P2 Seal"}, Txt())
        Assert.Equal(P(5, 5), All(Of MText)()(0).Location)
    End Sub

    <Fact>
    Public Sub Mistakes_ChangeNothing()
        Dim h = Add(M("abc"))
        Run("AnnChgCas", "*Cancel*")
        Assert.Contains("Nothing To Do", Run("AnnPreSuf", h(0), "", ""))
        Run("AnnChgTxt", h(0))
        Dlg("AnnIncFil", {"StaVal=x"})
        Assert.Contains(Seen, Function(t) t.Contains("Start and Increment Must Be Whole Numbers"))
        OnUi(Sub() Clipboard.Clear())
        Run("AnnHndPst")
        Assert.Contains(Seen, Function(t) t.Contains("Clipboard Does Not Contain Text"))
        Assert.Equal({"abc"}, Txt())
        ' None of these mistakes may change the text or store a start value.
        Assert.Null(Reg("AnnIncFil", "StaVal"))
    End Sub

    <Fact>
    Public Sub AnnAliSeg_ModesKeptOnCancel()
        Dim h = Add(M("A"), New Line(P(10, 0), P(10, 10)))
        ' The modes chosen before *Cancel* are still expected to be stored.
        Run("AnnAliSeg", h(0), "Move", "Midpoint", "Align", "Unchanged", "*Cancel*")
        Assert.Equal({"Midpoint", "Unchanged"}, {Reg("AnnAliSeg", "MovMod"), Reg("AnnAliSeg", "AliMod")})
        ' With Unchanged alignment the text keeps rotation 0 even though the line is vertical.
        Assert.Contains("Alignment [Unchanged], Move [Midpoint]", Run("AnnAliSeg", h(0), h(1) & " 10,7"))
        Assert.Equal(0, All(Of MText)()(0).Rotation)
    End Sub

    <Fact>
    Public Sub AnnHndPst_BadHandlesAndTables()
        Dim tb As New Table
        tb.SetSize(1, 2)
        Dim v = Convert.ToInt64(Add(tb)(0), 16), mt = Convert.ToInt64(Add(M("m"))(0), 16)
        ' lines of asterisks that hold no number are text
        OnUi(Sub() Clipboard.SetText("*99999*" & vbCr & "x" & vbCr & "*" & v & "*" & vbCr & "a | b" & vbCr & "*" & mt & "*" & vbCr & "*" & vbCr & "*note*"))
        ' Only the made-up handle 99999 counts as an error. The table row "a | b" is split into
        ' its two cells.
        Assert.Contains("(1) Errors", Run("AnnHndPst"))
        Assert.Equal("*\P*note*", All(Of MText)()(0).Contents)
        Dim c = All(Of Table)()(0).Cells
        Assert.Equal({"a", "b"}, {c(0, 0).TextString, c(0, 1).TextString})
    End Sub

    <Fact>
    Public Sub NumberRules_NoPointKeywordNonNumber()
        Dim h = Add(M("7 x"), M("N1"))
        ' With No, numbers without a point also get the decimals, so 7 becomes 7.00.
        Run("AnnNumDec", h(0), "2", "No")
        Assert.Equal("7.00 x", Txt()(0))
        Run("AnnIncCpy", "Increment", "5")
        Assert.Equal(5, Reg("AnnIncCpy", "IncVal"))
        ' "N1" is not a number, so no copy is made and the MText count stays at 2.
        Run("AnnIncCpy", h(1) & " 0,0", "3,3")
        Assert.Equal(2, All(Of MText).Count)
        Assert.Contains("Cnt:[0]", Run("AnnNumEva", h(1), "*Cancel*"))
    End Sub

End Class
