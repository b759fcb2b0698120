Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>Layout commands: delete every layout, rectangles to viewports, viewports to named views.</summary>
Public Module LyoCmdUtils

    ' The names of the layouts of the active drawing in tab order, Model left out unless asked for.
    Public Function LayoutNames(Optional ByVal WthMod As Boolean = False) As List(Of String)
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Return CType(ActDbs.LayoutDictionaryId.GetObject(OpenMode.ForRead), DBDictionary).Cast(Of DBDictionaryEntry).
                Select(Function(LyoEnt) CType(LyoEnt.Value.GetObject(OpenMode.ForRead), Layout)).OrderBy(Function(LyoObj) LyoObj.TabOrder).
                Select(Function(LyoObj) LyoObj.LayoutName).Where(Function(LyoNam) WthMod OrElse Not LyoNam.Equals("Model", StringComparison.OrdinalIgnoreCase)).ToList
        End Using
    End Function

    ' The selected objects of the given type, when paper space is on (TILEMODE 0); Nothing otherwise.
    Private Function PaperSelection(ByVal TypNam As String, ByVal PmtStr As String) As ObjectId()
        If CInt(Core.Application.GetSystemVariable("TILEMODE")) <> 0 Then
            EchoString(ActEdt, "DS> Set TILEMODE Variable to 0 to enable Paper Space", True)
            Return Nothing
        End If
        ActEdt.WriteMessage(vbLf & "DS> " & PmtStr)
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, TypNam)}))
        Return If(SelRes.Status = PromptStatus.OK, SelRes.Value.GetObjectIds, Nothing)
    End Function

    '*[LyoDelAll] Deletes every paper layout; the host keeps one empty Layout1.
    Public Sub DeleteAll()
        SetCommandHelp(ActEdt, "")
        Dim LyoNms As List(Of String) = LayoutNames()
        For Each LyoNam As String In LyoNms
            LayoutManager.Current.DeleteLayout(LyoNam)
        Next
        EchoString(ActEdt, "DS> Total of [" & LyoNms.Count & "] Layouts Deleted", True)
    End Sub

    '*[LyoRecCnv] Turns each selected closed four-sided polyline of paper space into a viewport of its extents.
    Public Sub RectConvert()
        SetCommandHelp(ActEdt, "")
        Dim ObjIds As ObjectId() = PaperSelection("LWPOLYLINE", "Select Rectangles ...")
        If ObjIds Is Nothing Then Exit Sub
        Dim CnvCnt As Integer = 0
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim SpcRec As BlockTableRecord = ActDbs.CurrentSpaceId.GetObject(OpenMode.ForWrite)
            For Each Oid As ObjectId In ObjIds
                Dim RecObj As Polyline = Oid.GetObject(OpenMode.ForWrite)
                If Not RecObj.Closed OrElse RecObj.NumberOfVertices <> 4 Then Continue For
                Dim RecExt As Extents3d = RecObj.GeometricExtents
                Dim VptObj As New Viewport
                VptObj.SetPropertiesFrom(RecObj)
                VptObj.CenterPoint = RecExt.MinPoint + (RecExt.MaxPoint - RecExt.MinPoint) / 2
                VptObj.Width = RecExt.MaxPoint.X - RecExt.MinPoint.X
                VptObj.Height = RecExt.MaxPoint.Y - RecExt.MinPoint.Y
                SpcRec.AppendEntity(VptObj)
                Trn.AddNewlyCreatedDBObject(VptObj, True)
                VptObj.On = True
                RecObj.Erase()
                CnvCnt += 1
            Next
            Trn.Commit()
        End Using
        EchoString(ActEdt, "DS> Total of [" & CnvCnt & "] Rectangles Converted to Viewports", True)
    End Sub

    '*[LyoVueCnv] Saves the view of each selected viewport as a named view "Layout-n".
    Public Sub ViewConvert()
        SetCommandHelp(ActEdt, "")
        Dim ObjIds As ObjectId() = PaperSelection("VIEWPORT", "Select Viewport Objects ...")
        If ObjIds Is Nothing Then Exit Sub
        Dim LyoNam As String = CStr(Core.Application.GetSystemVariable("CTAB"))
        Using Trn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim VueTbl As ViewTable = ActDbs.ViewTableId.GetObject(OpenMode.ForWrite)
            For Each Oid As ObjectId In ObjIds
                Dim VptObj As Viewport = Oid.GetObject(OpenMode.ForRead)
                Dim VueNum As Integer = 1
                While VueTbl.Has(LyoNam & "-" & VueNum) : VueNum += 1 : End While
                ' The view keeps the viewport's proportions: its width follows from the view height.
                Dim VueRec As New ViewTableRecord With {.Name = LyoNam & "-" & VueNum, .CenterPoint = VptObj.ViewCenter,
                    .Height = VptObj.ViewHeight, .Width = VptObj.ViewHeight * VptObj.Width / VptObj.Height}
                VueTbl.Add(VueRec)
                Trn.AddNewlyCreatedDBObject(VueRec, True)
                EchoString(ActEdt, "DS> View Saved: " & VueRec.Name, True)
            Next
            Trn.Commit()
        End Using
    End Sub

End Module
