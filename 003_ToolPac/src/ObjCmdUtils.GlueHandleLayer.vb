' Four AutoCAD commands edit drawing objects. GlueLines merges selected horizontal and vertical
' lines that share a coordinate, or stretches one picked line over a second and erases the second.
' HandleCmds moves entity handles through the clipboard and the command line to erase, highlight,
' list, report, swap or zoom to objects. HyperLaunch opens the hyperlinks attached to a picked
' object, and LayerByColor moves objects onto layers named by a prefix plus their colour index.
' The two keyword commands store the chosen keyword under "ToolPac" and reuse it as the next
' default, and each command makes its edits inside one transaction.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Partial Public Module ObjCmdUtils
#Region "OBJCMD : Command Members"

    ''' <summary>
    ''' Grid groups the selected lines by their shared coordinate and replaces each group with one
    ''' line over its full extent. Pair makes the first picked line span the two farthest endpoints
    ''' of both lines and erases the second.
    ''' </summary>
    Public Sub GlueLines()

        Call SetCommandHelp(ActEdt, "")

        Dim sSub As String = "ObjGluLin"
        Dim pKo As New PromptKeywordOptions(vbCrLf & "DS> Option:")
        pKo.Keywords.Add("Grid")
        pKo.Keywords.Add("Pair")
        ' The stored option becomes the default, falling back to "Pair" when nothing is stored. It
        ' is written back only after a valid answer, so a cancelled prompt keeps the old default.
        pKo.Keywords.Default = CStr(RegGetValue("ToolPac", sSub, "TopOpt", "Pair"))
        Dim pKr As PromptResult = ActEdt.GetKeywords(pKo)
        If pKr.Status <> PromptStatus.OK Then Exit Sub
        Call RegPutValue("ToolPac", sSub, "TopOpt", pKr.StringResult)
        Select Case pKr.StringResult
            Case "Grid"

                Dim oTyp As New List(Of TypedValue)
                ' DXF group code 0 is the entity type, so only LINE entities can be selected.
                Call oTyp.Add(New TypedValue(0, "LINE"))
                ActEdt.WriteMessage(vbLf & "DS> Select Line Objects ...")
                Dim sFil As New SelectionFilter(oTyp.ToArray)
                Dim pSr As PromptSelectionResult = ActEdt.GetSelection(sFil)
                If pSr.Status <> PromptStatus.OK Then Exit Sub

                Dim iDbl As Double
                ' Horizontal groups are keyed by the rounded Y and vertical groups by the rounded
                ' X. Each value list collects the coordinates along the line, from which only the
                ' minimum and maximum are later used.
                Dim oGrdH As New Dictionary(Of Double, List(Of Double))
                Dim oGrdV As New Dictionary(Of Double, List(Of Double))
                Dim oGrdIds As New List(Of ObjectId)
                Using Tr As Transaction = ActDbs.TransactionManager.StartTransaction
                    For Each oId As ObjectId In pSr.Value.GetObjectIds
                        Dim oLin As Line = oId.GetObject(OpenMode.ForRead)
                        Dim cSeg As New Segment(oLin.StartPoint, oLin.EndPoint)
                        Select Case True
                            ' A line that passes neither test is not added to oGrdIds, so it is
                            ' neither erased nor redrawn.
                            Case cSeg.IsHorz(5)
                                oGrdIds.Add(oId)
                                ' The rounded start Y is the key, so horizontal lines whose
                                ' rounded Y values match fall into the same group even when they
                                ' are far apart in X.
                                iDbl = RoundTo(oLin.StartPoint.Y, 8)
                                If oGrdH.ContainsKey(iDbl) = False Then
                                    Call oGrdH.Add(iDbl, New List(Of Double)({RoundTo(oLin.StartPoint.X, 8), RoundTo(oLin.EndPoint.X, 8)}))
                                Else
                                    Call oGrdH(iDbl).Add(oLin.StartPoint.X)
                                    Call oGrdH(iDbl).Add(oLin.EndPoint.X)
                                End If
                            Case cSeg.IsVert(5)
                                oGrdIds.Add(oId)
                                iDbl = RoundTo(oLin.StartPoint.X, 8)
                                If oGrdV.ContainsKey(iDbl) = False Then
                                    Call oGrdV.Add(iDbl, New List(Of Double)({RoundTo(oLin.StartPoint.Y, 8), RoundTo(oLin.EndPoint.Y, 8)}))
                                Else
                                    Call oGrdV(iDbl).Add(oLin.StartPoint.Y)
                                    Call oGrdV(iDbl).Add(oLin.EndPoint.Y)
                                End If
                        End Select
                    Next

                    ' Only the grouped lines are erased and redrawn. Erasing and redrawing happen in
                    ' one transaction, so nothing changes in the drawing unless the commit is reached.
                    Call ObjectErase(ActDbs, oGrdIds)

                    ' Each group becomes a single line from its smallest to its largest
                    ' coordinate. For example, lines at Y=5 from X=0 to 4 and from X=6 to 10
                    ' become one line from X=0 to 10 at Y=5, which also fills the gap.
                    For Each cKvp As KeyValuePair(Of Double, List(Of Double)) In oGrdH
                        Call AddLine(ActSpc, Minimum(cKvp.Value), cKvp.Key, Maximum(cKvp.Value), cKvp.Key)
                    Next
                    For Each cKvp As KeyValuePair(Of Double, List(Of Double)) In oGrdV
                        Call AddLine(ActSpc, cKvp.Key, Minimum(cKvp.Value), cKvp.Key, Maximum(cKvp.Value))
                    Next

                    Call Tr.Commit()
                End Using
            Case "Pair"
                Dim pEo As New PromptEntityOptions("DS> Pick Primary Segment:")
                Call pEo.SetRejectMessage(vbCrLf & "Select only line objects !!!")
                Call pEo.AddAllowedClass(GetType(Line), True)
                Dim pEr As PromptEntityResult = ActEdt.GetEntity(pEo)
                If pEr.Status <> PromptStatus.OK Then Exit Sub

                Dim pE2 As New PromptEntityOptions("DS> Pick Secondary Segment:")
                Call pE2.SetRejectMessage(vbCrLf & "Select only line objects !!!")
                Call pE2.AddAllowedClass(GetType(Line), True)
                Dim pE2r As PromptEntityResult = ActEdt.GetEntity(pE2)
                If pE2r.Status <> PromptStatus.OK Then Exit Sub
                Using Tr As Transaction = ActDbs.TransactionManager.StartTransaction
                    Dim oLin1 As Line = pEr.ObjectId.GetObject(OpenMode.ForWrite)
                    Dim oLin2 As Line = pE2r.ObjectId.GetObject(OpenMode.ForWrite)

                    ' The four endpoint pairings between the two lines are measured so that the
                    ' outermost pair can be found.
                    Dim p1p2 As Double = ExtMath.Distance(oLin1.StartPoint, oLin2.EndPoint, False)
                    Dim p2p1 As Double = ExtMath.Distance(oLin1.EndPoint, oLin2.StartPoint, False)
                    Dim p1p1 As Double = ExtMath.Distance(oLin1.StartPoint, oLin2.StartPoint, False)
                    Dim p2p2 As Double = ExtMath.Distance(oLin1.EndPoint, oLin2.EndPoint, False)

                    Dim iDbl As Double = Maximum(New List(Of Double)({p1p2, p2p1, p1p1, p2p2}))
                    Dim p1 As Point3d
                    Dim p2 As Point3d
                    Select Case True
                        ' On a tie, the first matching case wins, in the order p1p2, p2p1, p1p1,
                        ' p2p2.
                        Case iDbl.Equals(p1p2) : p1 = oLin1.StartPoint : p2 = oLin2.EndPoint
                        Case iDbl.Equals(p2p1) : p1 = oLin1.EndPoint : p2 = oLin2.StartPoint
                        Case iDbl.Equals(p1p1) : p1 = oLin1.StartPoint : p2 = oLin2.StartPoint
                        Case iDbl.Equals(p2p2) : p1 = oLin1.EndPoint : p2 = oLin2.EndPoint
                    End Select
                    ' Collinearity is not checked. Two lines at an angle produce a single line
                    ' joining their farthest ends.
                    oLin1.StartPoint = p1
                    oLin1.EndPoint = p2
                    oLin2.Erase()


                    Call Tr.Commit()
                End Using
        End Select

    End Sub

    ''' <summary>
    ''' Each keyword is a separate action. Copy and Erase work together: Copy writes handles to the
    ''' clipboard as text, and Erase reads that text back.
    ''' </summary>
    Public Sub HandleCmds()

        Call SetCommandHelp(ActEdt, "")

        Dim sSub As String = "ObjHndCmd"
        Dim pKo As New PromptKeywordOptions(vbCrLf & "DS> Handle:")
        pKo.Keywords.Add("Copy")
        pKo.Keywords.Add("Erase")
        pKo.Keywords.Add("Highlight")
        pKo.Keywords.Add("List")
        pKo.Keywords.Add("Obtain")
        pKo.Keywords.Add("Swap")
        pKo.Keywords.Add("Zoom")
        pKo.Keywords.Default = CStr(RegGetValue("ToolPac", sSub, "PriOpt", "Zoom"))
        Dim pKr As PromptResult = ActEdt.GetKeywords(pKo)
        ' A keyword status is accepted as well as OK.
        If pKr.Status <> PromptStatus.OK AndAlso pKr.Status <> PromptStatus.Keyword Then Exit Sub
        Call RegPutValue("ToolPac", sSub, "PriOpt", pKr.StringResult)
        Select Case pKr.StringResult
            Case "Copy"
                Dim pSo As New PromptSelectionOptions
                pSo.MessageForAdding = vbLf & "DS> Select Objects: "
                Dim pSr As PromptSelectionResult = ActEdt.GetSelection(pSo)
                If pSr.Status <> PromptStatus.OK Then Exit Sub
                Dim sBld As New System.Text.StringBuilder
                For Each oId As ObjectId In pSr.Value.GetObjectIds
                    ' Each handle is written as uppercase hexadecimal on its own line, which is
                    ' the text Erase later splits apart.
                    Dim sHand As String = oId.Handle.Value.ToString("X")
                    Call sBld.AppendLine(sHand)
                Next
                ' The clipboard is cleared first, so it holds only the handles from this
                ' selection.
                System.Windows.Forms.Clipboard.Clear()
                System.Windows.Forms.Clipboard.SetText(sBld.ToString)
            Case "Erase"
                If System.Windows.Forms.Clipboard.ContainsText = False Then Exit Sub
                Dim sBuf As String = System.Windows.Forms.Clipboard.GetText
                ' The text is split on carriage returns and line feeds, whichever ends the lines.
                Dim oSrc As New List(Of String)(sBuf.Split(ControlChars.Cr, ControlChars.Lf))
                If oSrc.Count <= 0 Then Exit Sub
                Using Tr As Transaction = ActDbs.TransactionManager.StartTransaction
                    For Each sStr As String In oSrc
                        ' Splitting CR+LF text also yields empty pieces between the two
                        ' characters. Only strings that convert to a valid ObjectId lead to an
                        ' erase.
                        Dim oId As ObjectId = ObjMix2Oid(sStr)
                        If oId.IsValid = True Then
                            Dim oEnt As Entity = oId.GetObject(OpenMode.ForWrite)
                            Call oEnt.Erase()
                        End If
                    Next
                    Call Tr.Commit()
                End Using
            Case "Highlight"
                Dim pSo As New PromptStringOptions(vbCrLf & "DS> Enter Handle:")
                Dim pSr As PromptResult = ActEdt.GetString(pSo)
                If pSr.Status <> PromptStatus.OK Then Exit Sub
                Dim iHand As String = pSr.StringResult
                Using Tr As Transaction = ActDbs.TransactionManager.StartTransaction
                    ' The handle text is converted, opened and highlighted inside the transaction.
                    Dim oId As ObjectId = ObjMix2Oid(iHand)
                    Dim oEnt As Entity = oId.GetObject(OpenMode.ForWrite)
                    Call oEnt.Highlight()
                    Call Tr.Commit()
                End Using
            Case "List"
                Dim pSo As New PromptStringOptions(vbCrLf & "DS> Enter Handle:")
                Dim pSr As PromptResult = ActEdt.GetString(pSo)
                If pSr.Status <> PromptStatus.OK Then Exit Sub
                ' Blank lines are echoed before and after the entity's List output to set it apart
                ' on the command line.
                Call EchoString(ActEdt, vbCr, True)
                Dim iHand As String = pSr.StringResult
                Using Tr As Transaction = ActDbs.TransactionManager.StartTransaction

                    Dim oId As ObjectId = ObjMix2Oid(iHand)
                    Dim oEnt As Entity = oId.GetObject(OpenMode.ForWrite)
                    Call oEnt.List()

                    Call Tr.Commit()
                End Using
                Call EchoString(ActEdt, vbCr, True)
            Case "Obtain"

                Dim pEo As New PromptEntityOptions(vbCrLf & "DS> Select Object:")
                Dim pEr As PromptEntityResult = ActEdt.GetEntity(pEo)
                If pEr.Status <> PromptStatus.OK Then Exit Sub
                ' The handle is shown in the same hexadecimal form that Copy writes, so it can be
                ' pasted back into the other options.
                Call EchoString(ActEdt, String.Format(vbCrLf & "DS> Handle: {0}, ObjectId: {1}", pEr.ObjectId.Handle.Value.ToString("X"), AsString(pEr.ObjectId)), True)

            Case "Swap"
                Dim pEo As New PromptEntityOptions(vbCrLf & "DS> First Object:")
                Dim pEr As PromptEntityResult = ActEdt.GetEntity(pEo)
                If pEr.Status <> PromptStatus.OK Then Exit Sub
                Dim pE2 As New PromptEntityOptions(vbCrLf & "DS> Second Object:")
                Dim p2r As PromptEntityResult = ActEdt.GetEntity(pE2)
                If p2r.Status <> PromptStatus.OK Then Exit Sub
                ' The handles are echoed before the swap, so the message shows them in the order
                ' the objects were picked.
                Call EchoString(ActEdt, "DS> Handles: " & pEr.ObjectId.Handle.Value.ToString("X") & " <> " & p2r.ObjectId.Handle.Value.ToString("X"), True)
                Using Tr As Transaction = ActDbs.TransactionManager.StartTransaction
                    Dim oEn1 As Entity = pEr.ObjectId.GetObject(OpenMode.ForWrite)
                    Dim oEn2 As Entity = p2r.ObjectId.GetObject(OpenMode.ForWrite)
                    ' SwapIdWith exchanges the two objects' identities, with both flags set so
                    ' extended data and extension dictionaries are swapped too.
                    Call oEn1.SwapIdWith(oEn2.ObjectId, True, True)
                    Call Tr.Commit()
                End Using
            Case "Zoom"
                Dim pSo As New PromptStringOptions(vbCrLf & "DS> Enter Handles:")
                Dim pSr As PromptResult = ActEdt.GetString(pSo)
                If pSr.Status <> PromptStatus.OK Then Exit Sub
                Dim iHand As String = pSr.StringResult
                Using Tr As Transaction = ActDbs.TransactionManager.StartTransaction
                    ' Only one handle string is converted, even though the prompt asks for
                    ' handles.
                    Dim oId As ObjectId = ObjMix2Oid(iHand)
                    If oId.IsValid = True Then
                        ' If the object is not an Entity, the cast fails. The exception is caught,
                        ' so the command ends without zooming and still commits.
                        Try
                            Dim oEnt As Entity = oId.GetObject(OpenMode.ForRead)
                            Dim oGeo As Extents3d = oEnt.GeometricExtents
                            ' The window spans the entity's geometric extents, with 0.05 passed as
                            ' the margin argument.
                            ZoomWindow(ActEdt, oGeo.MinPoint, oGeo.MaxPoint, 0.05F)
                        Catch ex As InvalidCastException
                            Call oId.GetObject(OpenMode.ForRead)
                        End Try
                    End If
                    Call Tr.Commit()
                End Using
        End Select

    End Sub

    ''' <summary>
    ''' The picked object's hyperlinks are launched one after another. Relative paths are first
    ''' resolved against the active drawing's full name.
    ''' </summary>
    Public Sub HyperLaunch()

        Call SetCommandHelp(ActEdt, "")

        Dim iHan As Long = Nothing
        ' PmtGetObject returns the picked object's handle in iHan. Cancelling ends the command.
        If PmtGetObject("DS> Select Object: ", iHan, New EntitySupport.PointX, "*", "") = False Then Exit Sub
        Dim dbs As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = dbs.TransactionManager.StartTransaction
            ' Passing False means a missing handle is not created.
            Dim objId As ObjectId = dbs.GetObjectId(False, New Handle(iHan), 0)
            ' The transaction is never committed, so disposing it aborts it and no change made to
            ' the opened object is kept.
            Dim oEnt As Entity = tr.GetObject(objId, OpenMode.ForWrite)
            If oEnt.Hyperlinks.Count > 0 Then
                For Each hypLink As HyperLink In oEnt.Hyperlinks
                    Dim sPth As String = hypLink.Name
                    ' Each relative link name is resolved with GetRelativeRev against the drawing
                    ' path before it is shown and launched.
                    If IsRelativeName(hypLink.Name) Then
                        sPth = GetRelativeRev(FullName(ActEdt), sPth)
                    End If
                    ActEdt.WriteMessage(vbLf & "DS> [" & sPth & "]")
                    Call FileLaunch(sPth)
                Next
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Each selected object goes onto a layer named from the prefix and its colour index, then is
    ''' set to ByLayer, so its appearance keeps the same colour index.
    ''' </summary>
    Public Sub LayerByColor()

        Call SetCommandHelp(ActEdt, "")

        Dim pSr As PromptSelectionResult = ActEdt.GetSelection()
        If pSr.Status <> PromptStatus.OK Then Exit Sub
        Dim oIds As New List(Of ObjectId)(pSr.Value.GetObjectIds)

        Dim pSo As New PromptStringOptions(vbCrLf & "DS> Prefix (Enter for none):")
        Dim pSr2 As PromptResult = ActEdt.GetString(pSo)
        If pSr2.Status <> PromptStatus.OK Then Exit Sub

        Dim oCharBad As New List(Of String)(New String() {"\", "<", ">", "/", "?", ControlChars.Quote, ":", ";", "*", "|", ",", "=", "`"})
        ' ValidName checks the prefix, and a rejected prefix stops the command before anything is
        ' changed.
        If ValidName(ActEdt, pSr2.StringResult) = False Then
            Call EchoString(ActEdt, "DS> Invalid Character in Specified Prefix !!!", True)
            Exit Sub
        End If

        ' The start time is used for the elapsed seconds reported at the end.
        Dim iTim As Date = Now

        Dim oLay As New Dictionary(Of String, ObjectId)

        Call EchoString(ActEdt, "DS> Processing Objects ... ", False)
        ' DoEvents gives the progress message a chance to appear before the loop begins.
        Call DoEvents()
        Using Tr As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim ltId As ObjectId = ActDbs.LayerTableId
            Dim lTab As LayerTable = ltId.GetObject(OpenMode.ForRead)

            ' Existing layers are loaded first, so a target name that already exists is reused
            ' instead of created again. Layer names in the table are unique, so these adds do not
            ' collide.
            For Each oId As ObjectId In lTab
                Dim lRec As LayerTableRecord = oId.GetObject(OpenMode.ForRead)
                Call oLay.Add(lRec.Name, lRec.ObjectId)
            Next

            For Each oId As ObjectId In oIds
                Dim oEnt As Entity = Tr.GetObject(oId, OpenMode.ForWrite)
                ' The layer name is the prefix followed by the colour index as three digits. For
                ' example, prefix "C-" with colour 7 gives "C-007". ByLayer takes its layer's colour
                ' first, and ByBlock gives "C-000".
                If oEnt.ColorIndex = 256 Then oEnt.ColorIndex = CType(Tr.GetObject(oEnt.LayerId, OpenMode.ForRead), LayerTableRecord).Color.ColorIndex
                Dim sLay As String = pSr2.StringResult & oEnt.ColorIndex.ToString("000")
                ' A missing layer is created once with the entity's colour index and cached. Later
                ' objects with the same colour reuse it.
                If oLay.ContainsKey(sLay) = False Then Call oLay.Add(sLay, LayerAdd(ActDbs, sLay, oEnt.ColorIndex))
                oEnt.LayerId = oLay.Item(sLay)
                ' The object is set back to ByLayer (256) after the move, so it now takes its
                ' colour from the new layer.
                oEnt.ColorIndex = 256
            Next
            Call Tr.Commit()
        End Using
        ' The final message repeats the progress text with the elapsed time in seconds to four
        ' decimals.
        Call EchoString(ActEdt, "DS> Processing Objects ... " & Now.Subtract(iTim).TotalSeconds.ToString("0.0000 Seconds"), True)
        Call DoEvents()

    End Sub

#End Region

End Module
