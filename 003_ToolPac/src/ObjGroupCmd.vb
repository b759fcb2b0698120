Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' The command-line group tool: Create a group of the selected objects (named, or anonymous on Enter), Add objects to
''' the group of a picked member, Remove the selected objects from their groups, Explode the group of a picked member.
''' </summary>
Public Module ObjGroupCmd

    ''' <summary>
    ''' Every input (option, group member, objects, name) is gathered before the transaction opens,
    ''' so cancelling at any prompt exits before the drawing is touched.
    ''' </summary>
    Public Sub ObjGrpCmd()
        SetCommandHelp(ActEdt, "")
        Dim KeyOpt As New PromptKeywordOptions(vbCrLf & "DS> Group Option:")
        KeyOpt.Keywords.Add("Create") : KeyOpt.Keywords.Add("Add") : KeyOpt.Keywords.Add("Remove") : KeyOpt.Keywords.Add("Explode")
        ' The last option used is offered as the default, read from the ToolPac ObjGrpCmd TopOpt
        ' setting, with Create on first use.
        KeyOpt.Keywords.Default = CStr(RegGetValue("ToolPac", "ObjGrpCmd", "TopOpt", "Create"))
        Dim KeyRes As PromptResult = ActEdt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK Then Exit Sub
        ' The option is saved only after a valid keyword is given, so a cancelled prompt keeps the
        ' earlier default.
        RegPutValue("ToolPac", "ObjGrpCmd", "TopOpt", KeyRes.StringResult)

        Dim GrpId As ObjectId = ObjectId.Null
        If KeyRes.StringResult = "Add" OrElse KeyRes.StringResult = "Explode" Then
            Dim EntRes As PromptEntityResult = ActEdt.GetEntity(New PromptEntityOptions(vbCrLf & "DS> Select Group Member:"))
            If EntRes.Status <> PromptStatus.OK Then Exit Sub
            ' When the picked object belongs to several groups, Add and Explode act only on the
            ' first group found in the group dictionary's order.
            GrpId = GroupsOf(EntRes.ObjectId).FirstOrDefault
            If GrpId.IsNull Then
                EchoString(ActEdt, "DS> Selected Object Is Not Grouped !!!", True)
                Exit Sub
            End If
        End If

        Dim SelIds As New List(Of ObjectId)
        ' Explode needs no object selection; Create, Add and Remove all do.
        If KeyRes.StringResult <> "Explode" Then
            Dim SelRes As PromptSelectionResult = ActEdt.GetSelection()
            If SelRes.Status <> PromptStatus.OK Then Exit Sub
            SelIds.AddRange(SelRes.Value.GetObjectIds)
        End If

        ' An empty name leaves the key as "*"; the message on creation reads the name back from
        ' the group, so it shows the name the group actually ends up with rather than this key.
        Dim GrpNam As String = "*"
        If KeyRes.StringResult = "Create" Then
            Dim StrOpt As New PromptStringOptions(vbCrLf & "DS> Group Name (Enter for unnamed):") With {.AllowSpaces = True}
            Dim StrRes As PromptResult = ActEdt.GetString(StrOpt)
            If StrRes.Status <> PromptStatus.OK Then Exit Sub
            If StrRes.StringResult <> "" Then GrpNam = StrRes.StringResult
        End If

        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            Select Case KeyRes.StringResult
                Case "Create"
                    Dim GrpDic As DBDictionary = Trx.GetObject(ActDbs.GroupDictionaryId, OpenMode.ForWrite)
                    ' Exiting here leaves the Using block without Commit, so the transaction is
                    ' discarded and no group is made.
                    If GrpDic.Contains(GrpNam) Then
                        EchoString(ActEdt, "DS> Group [" & GrpNam & "] Already Exists !!!", True)
                        Exit Sub
                    End If
                    Dim NewGrp As New Group("", True)
                    ' The group is put into the dictionary and registered with the transaction
                    ' before it gets its members, because a group takes entity ids only once it is
                    ' in the database.
                    GrpDic.SetAt(GrpNam, NewGrp)
                    Trx.AddNewlyCreatedDBObject(NewGrp, True)
                    NewGrp.AddObjectIds(SelIds)
                    EchoString(ActEdt, "DS> Group [" & NewGrp.Name & "] Created With (" & SelIds.Count & ") Objects.", True)
                Case "Add"
                    Dim WrkGrp As Group = Trx.GetObject(GrpId, OpenMode.ForWrite)
                    WrkGrp.AddObjectIds(SelIds)
                Case "Remove"
                    For Each SelId As ObjectId In SelIds
                        ' GroupsOf runs its own transaction nested inside this one; an object in
                        ' two groups is removed from both of them.
                        For Each OwnId As ObjectId In GroupsOf(SelId)
                            CType(Trx.GetObject(OwnId, OpenMode.ForWrite), Group).Remove(SelId)
                        Next
                    Next
                Case "Explode"
                    ' Erasing the group object removes only the grouping, and its member entities
                    ' stay in the drawing.
                    Trx.GetObject(GrpId, OpenMode.ForWrite).Erase()
            End Select
            Trx.Commit()
        End Using
    End Sub

    ' The groups of the active drawing that hold the entity.
    Private Function GroupsOf(ByVal EntId As ObjectId) As List(Of ObjectId)
        ' Every group in the dictionary is opened and its full id list searched, so the cost grows
        ' with the number of groups and their sizes.
        Dim GrpLst As New List(Of ObjectId)
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim GrpDic As DBDictionary = Trx.GetObject(ActDbs.GroupDictionaryId, OpenMode.ForRead)
            For Each GrpEnt As DBDictionaryEntry In GrpDic
                If CType(Trx.GetObject(GrpEnt.Value, OpenMode.ForRead), Group).GetAllEntityIds.Contains(EntId) Then GrpLst.Add(GrpEnt.Value)
            Next
            ' The transaction only reads, so committing it simply ends it.
            Trx.Commit()
        End Using
        Return GrpLst
    End Function

End Module
