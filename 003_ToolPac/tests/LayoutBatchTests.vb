Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

' Layout batch (LyoBatPrc), layouts from a PDF underlay (LyoFrmUnd) and solids to 3D faces (SolExpFac), behind the licence.
Public Class LayoutBatchTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so Fresh runs before every test method.
    ''' </summary>
    Public Sub New()
        Fresh()
    End Sub

    ' Runs the command; its dialog of type T is filled and pressed by act from its own message loop (so the harness
    ' answers the message boxes act raises), then closed.
    Private Shared Function Dlg(Of T As Form)(command As String, act As Action(Of Form)) As String
        ' seen makes act run only once, however often the handler is called for the same form. act
        ' runs on the form's message loop, so its exception is kept in err and rethrown after Run
        ' returns, with the original stack in the message. The form is closed only if act has not
        ' already disposed of it.
        Dim seen As Boolean = False, err As Exception = Nothing
        Answer = Function(f)
                     If Not TypeOf f Is T Then Return False
                     If Not seen Then
                         seen = True
                         f.BeginInvoke(Sub()
                                           Try
                                               act(f)
                                           Catch ex As Exception
                                               err = ex
                                           End Try
                                           If Not f.IsDisposed Then f.Close()
                                       End Sub)
                     End If
                     Return True
                 End Function
        Dim out = Run(command)
        If err IsNot Nothing Then Throw New Exception(err.ToString)
        Return out
    End Function

    ''' <summary>
    ''' C looks up a control of the form by its Name through Find.
    ''' </summary>
    Private Shared Function C(f As Form, name As String) As Control
        Return Find(f, Function(x) x.Name = name)
    End Function

    ' A drawing file with one paper layout besides Model (Layout1 in a new drawing).
    Private Shared Function Dwg(name As String) As String
        ' The drawing is written under Bin, and its path is returned for the batch list.
        Dim fil = Path.Combine(Bin, name & ".dwg")
        Using d As New Database(True, True)
            d.SaveAs(fil, DwgVersion.Current)
        End Using
        Return fil
    End Function

    Private Shared Function LayoutsOf(fil As String) As String()
        ' The file is read into a database created without a default drawing. ToArray materialises
        ' the sorted layout names before the transaction and database are disposed of; a lazy
        ' query would be read after disposal.
        Using d As New Database(False, True)
            d.ReadDwgFile(fil, FileShare.ReadWrite, False, Nothing)
            Using tr = d.TransactionManager.StartTransaction()
                Return CType(tr.GetObject(d.BlockTableId, OpenMode.ForRead), BlockTable).Cast(Of ObjectId).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), BlockTableRecord)).
                    Where(Function(b) b.IsLayout).Select(Function(b) CType(tr.GetObject(b.LayoutId, OpenMode.ForRead), Layout).LayoutName).OrderBy(Function(n) n).ToArray
            End Using
        End Using
    End Function

    <Fact>
    Public Sub LyoBatPrc_RenamesTheLayoutInEachDrawing_ReportsEachRow()
        ' gone is never written, so its row must report a missing file. The old name "layout1"
        ' still matches Layout1, and Cells(3) holds each row's status text after Accept.
        Dim a = Dwg("lyo_a"), gone = Path.Combine(Bin, "none.dwg"), rows As String() = Nothing
        Dlg(Of ToolPac.LyoBatchProc)("LyoBatPrc", Sub(f)
                                                      Dim lst = CType(C(f, "PrcLst"), DataGridView)
                                                      lst.Rows.Add(a) : lst.Rows.Add(gone)
                                                      C(f, "OldNam").Text = "layout1" : C(f, "NewNam").Text = "Sheet A"
                                                      CType(C(f, "Accept"), Button).PerformClick()
                                                      rows = lst.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(3).Value)).ToArray
                                                  End Sub)
        Assert.Equal({"Processed, Layout Renamed!", "Skipped, Drawing File Missing!"}, rows)
        Assert.Equal({"Model", "Sheet A"}, LayoutsOf(a))
    End Sub
    <Fact>
    Public Sub LyoFrmUnd_EachCheckedPageBecomesALayoutHoldingItsUnderlay()
        ' PdfPig writes a real two-page PDF; its pages are listed as "plan - 1" and "plan - 2" and
        ' start checked. Unchecking the first leaves one layout to be created.
        Dim pdf = Path.Combine(Bin, "plan.pdf"), bld As New UglyToad.PdfPig.Writer.PdfDocumentBuilder()
        bld.AddPage(144, 100) : bld.AddPage(200, 100)
        File.WriteAllBytes(pdf, bld.Build())
        Dim out = Dlg(Of ToolPac.LyoUnderlay)("LyoFrmUnd", Sub(f)
                                                              C(f, "PdfFil").Text = pdf
                                                              Dim pags = CType(C(f, "PagLst"), CheckedListBox)
                                                              Assert.Equal({"plan - 1", "plan - 2"}, pags.CheckedItems.Cast(Of String))
                                                              pags.SetItemChecked(0, False)
                                                              CType(C(f, "Accept"), Button).PerformClick()
                                                          End Sub)
        Assert.Contains("Total of (1) Layouts created", out)
        Using tr = Db.TransactionManager.StartTransaction()
            ' Single requires the new layout's block to hold exactly one entity, and it must be a
            ' PdfReference whose definition points at page "2" of the same file.
            Dim lyo = CType(tr.GetObject(CType(tr.GetObject(Db.LayoutDictionaryId, OpenMode.ForRead), DBDictionary).GetAt("plan - 2"), OpenMode.ForRead), Layout)
            Dim ref = CType(tr.GetObject(CType(tr.GetObject(lyo.BlockTableRecordId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).Single, OpenMode.ForRead), PdfReference)
            Dim def = CType(tr.GetObject(ref.DefinitionId, OpenMode.ForRead), PdfDefinition)
            Assert.Equal({pdf, "2"}, {def.SourceFileName, def.ItemName})
            Assert.False(CType(tr.GetObject(Db.LayoutDictionaryId, OpenMode.ForRead), DBDictionary).Contains("plan - 1"))
        End Using
    End Sub

    ' The host's PRODUCT, set for the test only (the face command needs a host with STL output, which only AutoCAD has).
    Private Shared Function Product(name As String) As String
        ' The old PRODUCT value is assigned to the function result before it is overwritten, so
        ' the caller can restore it by passing that value back.
        Dim vars = CType(GetType(SystemVariables).GetField("AppVars", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), Dictionary(Of String, Object))
        Product = CStr(vars("PRODUCT"))
        vars("PRODUCT") = name
    End Function

    ' A 10 x 5 x 2 box on layer 0 coloured red.
    Private Shared Function Box() As String
        ' The 10 x 5 outline is made into a region and extruded 2 high with no taper; each box has
        ' a surface area of 2*(50+20+10) = 160.
        Dim pl As New Polyline With {.Closed = True}
        For Each p In {New Point2d(0, 0), New Point2d(10, 0), New Point2d(10, 5), New Point2d(0, 5)}
            pl.AddVertexAt(pl.NumberOfVertices, p, 0, 0, 0)
        Next
        Dim sol As New Solid3d With {.ColorIndex = 1}
        sol.Extrude(CType(Region.CreateFromCurves(New DBObjectCollection From {pl})(0), Region), 2, 0)
        Return Add(sol)(0)
    End Function

    <Fact>
    Public Sub SolExpFac_SolidBecomesFacesOfItsSurface_OnlyOnAHostWithStlOutput()
        ' The Finally block restores PRODUCT even if the assertion fails; the refusal must leave
        ' both solids in place.
        Dim h = {Box(), Box()}
        Dim was = Product("IntelliCAD")
        Try
            Assert.Contains("Current engine cannot process this command", Run("SolExpFac", h(0)))
        Finally
            Product(was)
        End Try
        Assert.Equal(2, All(Of Solid3d).Count)
        ' the host stand-in is AutoCAD
        Assert.Contains("2 Solid(s) Exploded to 24 Face(s)", Run("SolExpFac", String.Join(" ", h)))
        Assert.Empty(All(Of Solid3d))
        Dim fcs = All(Of Face)()
        ' Each of the six box sides becomes two triangles, so 2 boxes x 6 x 2 = 24 faces. Every
        ' face repeats its third vertex as its fourth and keeps colour 1. Half the cross product's
        ' length is each triangle's area, and the sum must equal 2 x 160 = 320 to nine places.
        Assert.True(fcs.All(Function(f) f.ColorIndex = 1 AndAlso f.GetVertexAt(2) = f.GetVertexAt(3)))
        Dim area = fcs.Sum(Function(f) f.GetVertexAt(0).GetVectorTo(f.GetVertexAt(1)).CrossProduct(f.GetVertexAt(0).GetVectorTo(f.GetVertexAt(2))).Length / 2)
        Assert.Equal(2 * 2 * (50 + 20 + 10), area, 9)
    End Sub

    <Fact>
    Public Sub Mistakes_NoDrawings_NoPages_NoSolids_LeaveAllAsItWas()
        ' Accepting with no drawings or no pages only raises a message: the layouts stay as
        ' Layout1 alone, and the line is neither exploded nor removed.
        Dlg(Of ToolPac.LyoBatchProc)("LyoBatPrc", Sub(f) CType(C(f, "Accept"), Button).PerformClick())
        Assert.Contains(Seen, Function(s) s.Contains("No Files Selected To Process"))
        Dlg(Of ToolPac.LyoUnderlay)("LyoFrmUnd", Sub(f) CType(C(f, "Accept"), Button).PerformClick())
        Assert.Contains(Seen, Function(s) s.Contains("No PDF Pages Selected"))
        Assert.Equal({"Layout1"}, ToolPac.LyoCmdUtils.LayoutNames().ToArray)
        Dim line = Add(New Line(Point3d.Origin, New Point3d(1, 1, 0)))
        Assert.DoesNotContain("Exploded", Run("SolExpFac", line(0)))
        Assert.Single(All(Of Line))
    End Sub
End Class
