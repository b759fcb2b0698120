Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Block attributes edited from the command line (a value acquired from another annotation, typed, or set in many
''' inserts at once; inserts lifted to the elevation an attribute holds; an attribute moved) and curves broken at inserts.
''' </summary>
Partial Public Module BlkCmdUtils

#Region "Attributes"

    ''' <summary>An attribute the user picks inside an insert, opened for write (Nothing on Enter or Cancel).</summary>
    Private Function AttPick(ByVal PmtStr As String, ByVal WrkTrn As Transaction) As AttributeReference
        Do
            Dim PikRes As PromptNestedEntityResult = ActEdt.GetNestedEntity(New PromptNestedEntityOptions(vbLf & PmtStr))
            If PikRes.Status <> PromptStatus.OK Then Return Nothing
            Dim AttRef As AttributeReference = TryCast(WrkTrn.GetObject(PikRes.ObjectId, OpenMode.ForWrite), AttributeReference)
            If AttRef IsNot Nothing Then Return AttRef
            EchoString(ActEdt, "DS> Not An Attribute!")
        Loop
    End Function

    ''' <summary>The inserts the user selects (the pick-first set first); none when cancelled.</summary>
    Private Function InsSelect() As ObjectId()
        Dim SelOpt As New PromptSelectionOptions With {.MessageForAdding = vbLf & "DS> Select Inserts:"}
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(SelOpt, New SelectionFilter({New TypedValue(0, "INSERT")}))
        Return If(SelRes.Status = PromptStatus.OK, SelRes.Value.GetObjectIds, New ObjectId() {})
    End Function

    ''' <summary>A tag typed by the user, offered the last one given to the command; empty when cancelled.</summary>
    Private Function TagAsk(ByVal CmdKey As String) As String
        Dim TagOpt As New PromptStringOptions(vbLf & "DS> Attribute Tag:") With {.DefaultValue = GenRegistry.RegGetValue("ToolPac", CmdKey, "TagNam", ""), .UseDefaultValue = True}
        Dim TagRes As PromptResult = ActEdt.GetString(TagOpt)
        If TagRes.Status <> PromptStatus.OK OrElse TagRes.StringResult = "" Then Return ""
        GenRegistry.RegPutValue("ToolPac", CmdKey, "TagNam", TagRes.StringResult)
        Return TagRes.StringResult
    End Function

    ''' <summary>The insert's attribute with the tag (case ignored), or Nothing.</summary>
    Public Function AttByTag(ByVal BlkRef As BlockReference, ByVal TagStr As String) As AttributeReference
        For Each AttOid As ObjectId In BlkRef.AttributeCollection
            Dim AttRef As AttributeReference = AttOid.GetObject(OpenMode.ForWrite)
            If String.Equals(AttRef.Tag, TagStr, StringComparison.OrdinalIgnoreCase) Then Return AttRef
        Next
        Return Nothing
    End Function

    ''' <summary>Names of the blocks that define attributes, sorted (read in the open transaction).</summary>
    Public Function AttBlocks() As List(Of String)
        Return BlockList(ActDbs, False, False).Where(Function(BlkNam) BlockRecByName(ActDbs, BlkNam, OpenMode.ForRead).HasAttributeDefinitions).ToList
    End Function

    ''' <summary>BlkAttAcq: the text of a picked annotation or attribute goes into each attribute picked next, until Enter.</summary>
    Public Sub AttrAcquire()
        Dim SrcRes As PromptNestedEntityResult = ActEdt.GetNestedEntity(New PromptNestedEntityOptions(vbLf & "DS> Select Source Text:"))
        If SrcRes.Status <> PromptStatus.OK Then Exit Sub
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim SrcTxt As String = GetText(WrkTrn.GetObject(SrcRes.ObjectId, OpenMode.ForRead), False)
            If SrcTxt = "" Then EchoString(ActEdt, "DS> Source Has No Text!") : Exit Sub
            Dim AttQty As Integer = 0
            Do
                Dim AttRef As AttributeReference = AttPick("DS> Select Target Attribute:", WrkTrn)
                If AttRef Is Nothing Then Exit Do
                AttRef.TextString = SrcTxt : AttQty += 1
            Loop
            WrkTrn.Commit()
            EchoString(ActEdt, "DS> " & AttQty & " Attribute(s) Set To: " & SrcTxt)
        End Using
    End Sub

    ''' <summary>BlkAttElv: each selected insert goes to the elevation its attribute of the tag holds; those without a number there stay.</summary>
    Public Sub AttrElevate()
        Dim InsIds As ObjectId() = InsSelect()
        If InsIds.Length = 0 Then Exit Sub
        Dim TagStr As String = TagAsk("BlkAttElv")
        If TagStr = "" Then Exit Sub
        Dim ElvQty As Integer = 0
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each InsOid As ObjectId In InsIds
                Dim BlkRef As BlockReference = WrkTrn.GetObject(InsOid, OpenMode.ForWrite)
                Dim AttRef As AttributeReference = AttByTag(BlkRef, TagStr), ElvVal As Double
                If AttRef Is Nothing OrElse Not Double.TryParse(AttRef.TextString, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, ElvVal) Then Continue For
                BlkRef.TransformBy(Matrix3d.Displacement(New Vector3d(0, 0, ElvVal - BlkRef.Position.Z)))
                ElvQty += 1
            Next
            WrkTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & ElvQty & " of " & InsIds.Length & " Insert(s) Elevated")
    End Sub

    ''' <summary>BlkAttQui: each picked attribute takes the value typed (its own offered), until Enter.</summary>
    Public Sub AttrQuick()
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Do
                Dim AttRef As AttributeReference = AttPick("DS> Select Attribute:", WrkTrn)
                If AttRef Is Nothing Then Exit Do
                Dim ValOpt As New PromptStringOptions(vbLf & "DS> " & AttRef.Tag & " Value:") With {.AllowSpaces = True, .DefaultValue = AttRef.TextString, .UseDefaultValue = True}
                Dim ValRes As PromptResult = ActEdt.GetString(ValOpt)
                If ValRes.Status <> PromptStatus.OK Then Exit Do
                AttRef.TextString = ValRes.StringResult
            Loop
            WrkTrn.Commit()
        End Using
    End Sub

    ''' <summary>BlkAttMov: a picked attribute moves from its insertion point (the alignment point unless left on the base line) to the point given.</summary>
    Public Sub AttrMove()
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AttRef As AttributeReference = AttPick("DS> Select Attribute To Move:", WrkTrn)
            If AttRef Is Nothing Then Exit Sub
            Dim BasPnt As Point3d = If(AttRef.HorizontalMode = TextHorizontalMode.TextLeft AndAlso AttRef.VerticalMode = TextVerticalMode.TextBase, AttRef.Position, AttRef.AlignmentPoint)
            Dim DstRes As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> New Location:") With {.BasePoint = BasPnt, .UseBasePoint = True})
            If DstRes.Status <> PromptStatus.OK Then Exit Sub
            AttRef.TransformBy(Matrix3d.Displacement(BasPnt.GetVectorTo(DstRes.Value)))
            WrkTrn.Commit()
        End Using
    End Sub

    ''' <summary>BlkAttSet: the attribute of the tag takes the value typed in every selected insert that has it.</summary>
    Public Sub AttrSetCmd()
        Dim InsIds As ObjectId() = InsSelect()
        If InsIds.Length = 0 Then Exit Sub
        Dim TagStr As String = TagAsk("BlkAttSet")
        If TagStr = "" Then Exit Sub
        Dim ValRes As PromptResult = ActEdt.GetString(New PromptStringOptions(vbLf & "DS> " & TagStr & " Value:") With {.AllowSpaces = True})
        If ValRes.Status <> PromptStatus.OK Then Exit Sub
        Dim SetQty As Integer = 0
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each InsOid As ObjectId In InsIds
                Dim AttRef As AttributeReference = AttByTag(WrkTrn.GetObject(InsOid, OpenMode.ForRead), TagStr)
                If AttRef IsNot Nothing Then AttRef.TextString = ValRes.StringResult : SetQty += 1
            Next
            WrkTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & SetQty & " of " & InsIds.Length & " Insert(s) Set")
    End Sub

#End Region

#Region "Blocks"

    ''' <summary>BlkBrkIns: the curves of the current space that pass through a selected insert's insertion point are broken there.</summary>
    Public Sub BreatAtPoint()
        Dim InsIds As ObjectId() = InsSelect()
        If InsIds.Length = 0 Then Exit Sub
        Dim BrkQty As Integer = 0
        Using WrkTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim InsPts As List(Of Point3d) = InsIds.Select(Function(InsOid) CType(WrkTrn.GetObject(InsOid, OpenMode.ForRead), BlockReference).Position).ToList
            Dim SpcIds As List(Of ObjectId) = CType(WrkTrn.GetObject(ActDbs.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).ToList
            For Each EntOid As ObjectId In SpcIds
                If EntOid.IsErased Then Continue For
                Dim CrvObj As Curve = TryCast(WrkTrn.GetObject(EntOid, OpenMode.ForRead), Curve)
                If CrvObj Is Nothing Then Continue For
                Dim OnPts As List(Of Point3d) = InsPts.Where(Function(InsPnt) CrvObj.GetClosestPointTo(InsPnt, False).DistanceTo(InsPnt) < 0.000001).ToList
                If OnPts.Count > 0 AndAlso CrvObj.Break(OnPts, True).Count > 0 Then BrkQty += 1
            Next
            WrkTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & BrkQty & " Curve(s) Broken At " & InsIds.Length & " Insert(s)")
    End Sub

#End Region

End Module
