Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' The conversion commands: each replaces the picked objects with objects of another type that
''' keep their geometry, text and properties, then reports how many it converted.
''' </summary>
Public Module CnvCmdUtils

    ' The ids of the objects of the given DXF types the user selects; none when cancelled.
    Private Function CnvSelect(ByVal DxfTyp As String, ByVal PmtMsg As String) As ObjectId()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")
        SupExtEditor.ActEdt().WriteMessage(vbLf & "DS> Select " & PmtMsg & " ...")
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(New SelectionFilter({New TypedValue(0, DxfTyp)}))
        If SelRes.Status <> PromptStatus.OK Then Return New ObjectId() {}
        Return SelRes.Value.GetObjectIds
    End Function

    ' Adds the new entity to the current space with the properties of the old one, then erases the old one.
    Private Sub CnvReplace(ByVal Trn As Transaction, ByVal OldEnt As Entity, ByVal NewEnt As Entity)
        NewEnt.SetPropertiesFrom(OldEnt)
        SupExtEditor.ActSpc().AppendEntity(NewEnt)
        Trn.AddNewlyCreatedDBObject(NewEnt, True)
        OldEnt.UpgradeOpen()
        OldEnt.Erase()
    End Sub

    ' Runs Act on each selected object in one transaction and reports the count.
    Private Sub CnvEach(ByVal DxfTyp As String, ByVal PmtMsg As String, ByVal Act As Action(Of Transaction, Entity))
        Dim SelIds As ObjectId() = CnvSelect(DxfTyp, PmtMsg)
        If SelIds.Length = 0 Then Exit Sub
        Using Trn As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            For Each SelId In SelIds
                Act(Trn, CType(Trn.GetObject(SelId, OpenMode.ForRead), Entity))
            Next
            Trn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> (" & SelIds.Length & ") " & PmtMsg & " Converted.", True)
    End Sub

    ' An MText placed, sized and turned like the text, its top left corner at the top of the text.
    Private Function CnvMtext(ByVal TxtEnt As DBText, ByVal Contents As String) As MText
        Dim UpVec As New Vector3d(-Math.Sin(TxtEnt.Rotation), Math.Cos(TxtEnt.Rotation), 0)
        Return New MText With {.Contents = Contents, .Location = TxtEnt.Position + UpVec * TxtEnt.Height, .Attachment = AttachmentPoint.TopLeft,
            .TextHeight = TxtEnt.Height, .Rotation = TxtEnt.Rotation, .TextStyleId = TxtEnt.TextStyleId}
    End Function

    ' An attribute definition in place of the text; its tag from the text unless given.
    Private Sub CnvAttDef(ByVal Trn As Transaction, ByVal TxtEnt As DBText, Optional ByVal AttTag As String = "")
        If AttTag = "" Then AttTag = TxtEnt.TextString.Trim.Replace(" ", "_").ToUpper
        CnvReplace(Trn, TxtEnt, New AttributeDefinition With {.Position = TxtEnt.Position, .Height = TxtEnt.Height, .Rotation = TxtEnt.Rotation,
            .TextStyleId = TxtEnt.TextStyleId, .TextString = TxtEnt.TextString, .Tag = AttTag, .Prompt = AttTag})
    End Sub

    ''' <summary>Each classic leader becomes a multileader with the leader's arrow point and its MText annotation.</summary>
    Public Sub LeaderToMleader()
        CnvEach("LEADER", "Leaders", Sub(Trn, Ent)
                                         Dim LdrEnt As Leader = CType(Ent, Leader)
                                         Dim MldEnt As New MLeader
                                         If Not LdrEnt.Annotation.IsNull AndAlso TypeOf Trn.GetObject(LdrEnt.Annotation, OpenMode.ForRead) Is MText Then
                                             Dim AnnMtx As MText = CType(Trn.GetObject(LdrEnt.Annotation, OpenMode.ForWrite), MText)
                                             MldEnt.MText = AnnMtx
                                             AnnMtx.Erase()
                                         End If
                                         MldEnt.AddLeaderLine(LdrEnt.VertexAt(0))
                                         CnvReplace(Trn, LdrEnt, MldEnt)
                                     End Sub)
    End Sub

    ''' <summary>Each line or polyline becomes a leader through its vertices, the arrow at its start.</summary>
    Public Sub LinearToLeader()
        CnvEach("LINE,LWPOLYLINE", "Lines", Sub(Trn, Ent)
                                                Dim LdrEnt As New Leader
                                                For Each VtxPnt In SupExtCurve.Points(CType(Ent, Curve), New PointParms(-1))
                                                    LdrEnt.AppendVertex(VtxPnt)
                                                Next
                                                CnvReplace(Trn, Ent, LdrEnt)
                                            End Sub)
    End Sub

    ''' <summary>Each region becomes one closed polyline per loop.</summary>
    Public Sub RegionToPoly()
        CnvEach("REGION", "Regions", Sub(Trn, Ent)
                                         For Each PlyEnt As Entity In SupExtRegion.ToPolylines(CType(Ent, Region))
                                             SupExtEditor.ActSpc().AppendEntity(PlyEnt)
                                             Trn.AddNewlyCreatedDBObject(PlyEnt, True)
                                         Next
                                         Ent.UpgradeOpen()
                                         Ent.Erase()
                                     End Sub)
    End Sub

    ''' <summary>Each 2D solid becomes a closed polyline (CnvTyp 1) or a 3D face (CnvTyp 2) on its corners.</summary>
    Public Sub SolidToOther(ByVal CnvTyp As Integer)
        CnvEach("SOLID", "Solids", Sub(Trn, Ent)
                                       Dim SolEnt As Solid = CType(Ent, Solid)
                                       ' A solid keeps its corners crosswise: the third and fourth are swapped around the outline.
                                       Dim CrnLst As List(Of Point3d) = {0, 1, 3, 2}.Select(Function(i) SolEnt.GetPointAt(CShort(i))).ToList
                                       If CnvTyp = 2 Then
                                           CnvReplace(Trn, SolEnt, New Face(CrnLst(0), CrnLst(1), CrnLst(2), CrnLst(3), True, True, True, True))
                                       Else
                                           ' A three-cornered solid repeats its last corner.
                                           If CrnLst(2).DistanceTo(CrnLst(3)) < 0.000001 Then CrnLst.RemoveAt(3)
                                           Dim PlyEnt As Curve = CType(SupExtPoint3d.ToPolyline(CrnLst), Curve)
                                           PlyEnt.Closed = True
                                           CnvReplace(Trn, SolEnt, PlyEnt)
                                       End If
                                   End Sub)
    End Sub

    ''' <summary>The picked text becomes an attribute definition with the tag the user gives.</summary>
    Public Sub TextToAttDef()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Text:")
        EntOpt.SetRejectMessage(vbLf & "Select only Text objects !!!")
        EntOpt.AddAllowedClass(GetType(DBText), True)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Using Trn As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            Dim TxtEnt As DBText = CType(Trn.GetObject(EntRes.ObjectId, OpenMode.ForRead), DBText)
            Dim TagOpt As New PromptStringOptions(vbLf & "DS> Attribute Tag:") With {.DefaultValue = TxtEnt.TextString.Trim.Replace(" ", "_").ToUpper}
            Dim TagRes As PromptResult = SupExtEditor.ActEdt().GetString(TagOpt)
            If TagRes.Status <> PromptStatus.OK OrElse TagRes.StringResult.Trim = "" Then Exit Sub
            CnvAttDef(Trn, TxtEnt, TagRes.StringResult.Trim.Replace(" ", "_").ToUpper)
            Trn.Commit()
        End Using
    End Sub

    ''' <summary>Each selected text becomes an attribute definition tagged after its own text.</summary>
    Public Sub TextToAttMulti()
        CnvEach("TEXT", "Texts", Sub(Trn, Ent) CnvAttDef(Trn, CType(Ent, DBText)))
    End Sub

    ''' <summary>The picked text or MText becomes the text of a multileader whose arrow is at the picked point.</summary>
    Public Sub TextToLeader()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Text or Mtext:")
        EntOpt.SetRejectMessage(vbLf & "Select only Text or Mtext objects !!!")
        EntOpt.AddAllowedClass(GetType(DBText), True)
        EntOpt.AddAllowedClass(GetType(MText), True)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt().GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PntRes As PromptPointResult = SupExtEditor.ActEdt().GetPoint(New PromptPointOptions(vbLf & "DS> Arrow Point:"))
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Using Trn As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            Dim Ent As Entity = CType(Trn.GetObject(EntRes.ObjectId, OpenMode.ForRead), Entity)
            Dim MldEnt As New MLeader
            MldEnt.MText = If(TypeOf Ent Is MText, CType(Ent, MText), CnvMtext(CType(Ent, DBText), CType(Ent, DBText).TextString))
            MldEnt.AddLeaderLine(PntRes.Value)
            CnvReplace(Trn, Ent, MldEnt)
            Trn.Commit()
        End Using
    End Sub

    ''' <summary>Each selected text becomes an MText of its own.</summary>
    Public Sub TextToMtextMulti()
        CnvEach("TEXT", "Texts", Sub(Trn, Ent) CnvReplace(Trn, Ent, CnvMtext(CType(Ent, DBText), CType(Ent, DBText).TextString)))
    End Sub

    ''' <summary>The selected texts become one MText, their lines from top to bottom, placed and styled like the top one.</summary>
    Public Sub TextToMtextSingle()
        Dim SelIds As ObjectId() = CnvSelect("TEXT", "Texts")
        If SelIds.Length = 0 Then Exit Sub
        Using Trn As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
            Dim TxtLst As List(Of DBText) = SelIds.Select(Function(i) CType(Trn.GetObject(i, OpenMode.ForRead), DBText)).
                OrderByDescending(Function(t) t.Position.Y).ThenBy(Function(t) t.Position.X).ToList
            Dim NewMtx As MText = CnvMtext(TxtLst(0), String.Join("\P", TxtLst.Select(Function(t) t.TextString)))
            CnvReplace(Trn, TxtLst(0), NewMtx)
            For Each TxtEnt In TxtLst.Skip(1)
                TxtEnt.UpgradeOpen()
                TxtEnt.Erase()
            Next
            Trn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> (" & SelIds.Length & ") Texts Joined into Mtext.", True)
    End Sub

End Module
