Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>Dimension commands: two linear dimensions joined into one, overridden dimension texts flagged.</summary>
Public Module DimCmdUtils

    ''' <summary>
    ''' Joins two linear dimensions into the first: its extension lines go to the outermost two of the four, measured
    ''' along its direction; the second is erased.
    ''' </summary>
    Public Sub JoinTwoDims()
        Dim Edt As Editor = SupExtEditor.ActEdt()
        Dim DimOid(1) As ObjectId
        For DimIdx As Integer = 0 To 1
            Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select " & If(DimIdx = 0, "First", "Second") & " Linear Dimension: ")
            EntOpt.SetRejectMessage(vbLf & "Must be a linear dimension.")
            EntOpt.AddAllowedClass(GetType(AlignedDimension), True)
            EntOpt.AddAllowedClass(GetType(RotatedDimension), True)
            Dim EntRes As PromptEntityResult = Edt.GetEntity(EntOpt)
            If EntRes.Status <> PromptStatus.OK Then Exit Sub
            DimOid(DimIdx) = EntRes.ObjectId
        Next
        If DimOid(0) = DimOid(1) Then SupExtEditor.EchoString(Edt, "DS> The same dimension was picked twice.") : Exit Sub
        Using Trn As Transaction = Edt.Document.TransactionManager.StartTransaction
            Dim DimOne As Object = Trn.GetObject(DimOid(0), OpenMode.ForWrite), DimTwo As Object = Trn.GetObject(DimOid(1), OpenMode.ForWrite)
            Dim BasPnt As Point3d = DimOne.XLine1Point
            Dim DirVec As Vector3d = If(TypeOf DimOne Is RotatedDimension, New Vector3d(Math.Cos(DimOne.Rotation), Math.Sin(DimOne.Rotation), 0), BasPnt.GetVectorTo(DimOne.XLine2Point).GetNormal)
            Dim PntLst As List(Of Point3d) = New List(Of Point3d) From {DimOne.XLine1Point, DimOne.XLine2Point, DimTwo.XLine1Point, DimTwo.XLine2Point}.
                OrderBy(Function(WrkPnt) BasPnt.GetVectorTo(WrkPnt).DotProduct(DirVec)).ToList
            DimOne.XLine1Point = PntLst.First
            DimOne.XLine2Point = PntLst.Last
            DimTwo.Erase()
            Trn.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Marks (an X at the text) each selected dimension whose text replaces its measurement, that is text without
    ''' the "&lt;&gt;" that stands for it, and tells how many there are.
    ''' </summary>
    Public Sub FlagOverride()
        Dim Edt As Editor = SupExtEditor.ActEdt()
        Dim SelRes As PromptSelectionResult = Edt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "DIMENSION")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim OvrCnt As Integer = 0
        Using Trn As Transaction = Edt.Document.TransactionManager.StartTransaction
            For Each DimOid As ObjectId In SelRes.Value.GetObjectIds
                Dim WrkDim As Dimension = Trn.GetObject(DimOid, OpenMode.ForRead)
                If WrkDim.DimensionText = "" OrElse WrkDim.DimensionText.Contains("<>") Then Continue For
                SupExtEditor.GrMarker(WrkDim.TextPosition, 1)
                OvrCnt += 1
            Next
            Trn.Commit()
        End Using
        SupExtEditor.EchoString(Edt, "DS> " & OvrCnt & " of " & SelRes.Value.GetObjectIds.Length & " Dimension(s) Overridden.")
    End Sub

End Module
