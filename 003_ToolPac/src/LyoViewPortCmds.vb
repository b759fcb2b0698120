Option Strict Off
Option Explicit On
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices

Module LyoViewPortCmds
     ' Add Polygon clipping boundary to viewports
    Sub Polygonal()
        If Core.Application.GetSystemVariable("TILEMODE") = 0 Then
            'just in case help is not displaying right
            Call SetCommandHelp(ActEdt, "")
            ' Build a filter list so that only
            ' Viewports are selected
            Dim acTypValAr As New List(Of TypedValue)()
            acTypValAr.Add(New TypedValue(DxfCode.Start, "VIEWPORT"))
            ' Ask the user to select entities
            ActEdt.WriteMessage(vbLf & "DS> " & "Select Viewport Objects ...")
            Dim acSelFtr As New SelectionFilter(acTypValAr.ToArray())
            Dim acSSPrompt As PromptSelectionResult
            acSSPrompt = ActEdt.GetSelection(acSelFtr)
            ' If the prompt status is OK, objects were selected
            If acSSPrompt.Status = PromptStatus.OK Then
                Dim Changes As Integer
                Changes = 0
                Using acTrans As Transaction = ActDbs.TransactionManager.StartTransaction()
                    Dim acBlkTblRec As BlockTableRecord
                    ' The current space is opened once and every new boundary goes into it.
                    acBlkTblRec = ActDbs.CurrentSpaceId.GetObject(OpenMode.ForWrite)
                    For Each ObjNom As ObjectId In acSSPrompt.Value.GetObjectIds
                        Dim Rectangular As Viewport
                        ' Open the selected object for write
                        Rectangular = ObjNom.GetObject(OpenMode.ForWrite)
                        ' Viewports that already have a clip boundary are skipped, so running the
                        ' command again adds no second boundary and leaves them out of the count.
                        If Not Rectangular.NonRectClipEntityId.IsValid = True Then
                            Dim ExtIni As Extents3d
                            ' The viewport's rectangle comes from its extents. For example, (0,0)
                            ' to (10,5) gives the corners (0,0), (0,5), (10,5) and (10,0).
                            ExtIni = Rectangular.GeometricExtents
                            Dim PoliCOT As New Polyline(4)
                            PoliCOT.SetDatabaseDefaults(ActDbs)
                            ' The boundary takes the viewport's layer and other entity properties
                            ' instead of the drawing defaults.
                            PoliCOT.SetPropertiesFrom(Rectangular)
                            ' Define the four corners (clockwise)
                            PoliCOT.AddVertexAt(0, ExtIni.LowerLeft(False).To2D(), 0.0, 0.0, 0.0)
                            PoliCOT.AddVertexAt(1, ExtIni.UpperLeft(False).To2D(), 0.0, 0.0, 0.0)
                            PoliCOT.AddVertexAt(2, ExtIni.UpperRight(False).To2D(), 0.0, 0.0, 0.0)
                            PoliCOT.AddVertexAt(3, ExtIni.LowerRight(False).To2D(), 0.0, 0.0, 0.0)
                            PoliCOT.Closed = True
                            ' Add the new object to the block table record and the transaction
                            acBlkTblRec.AppendEntity(PoliCOT)
                            acTrans.AddNewlyCreatedDBObject(PoliCOT, True)
                            ' The polyline has no ObjectId until AppendEntity runs, so the clip
                            ' link must come after the boundary is added.
                            Rectangular.NonRectClipEntityId = PoliCOT.ObjectId
                            Rectangular.NonRectClipOn = True
                            Changes = Changes + 1
                        End If
                    Next
                    ' A single commit covers every viewport; an error before it discards all
                    ' boundaries and clip changes.
                    acTrans.Commit()
                End Using
                Call EchoString(ActEdt, "DS> " & "Total of [" & Changes.ToString & "] Viewports Processed", True)
            End If
        Else
            Call EchoString(ActEdt, "DS> " & "Set TILEMODE Variable to 0 to enable Paper Space", True)
        End If
    End Sub
    'change the Lock value to the Viewports
    Sub ToggleLock()
        Dim Manijales As Long = 0
        Dim tesPointX As EntitySupport.PointX
        If AcdApp.PmtGetObject("DS> " & "Select Viewport: ", Manijales, tesPointX, "VIEWPORT", "") Then
            'get database reference and start edition
            Dim acCurDb As Database
            acCurDb = Core.Application.DocumentManager.MdiActiveDocument.Database
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                ' The picked handle is turned back into an ObjectId without creating one if it is
                ' missing.
                Dim Oid As ObjectId = acCurDb.GetObjectId(False, New Handle(Manijales), 0)
                'open the object for write
                Dim XVP As Viewport = acTrans.GetObject(Oid, OpenMode.ForWrite)
                'change the Lock Value to the viewport
                If XVP.Locked Then
                    XVP.Locked = False
                Else
                    XVP.Locked = True
                End If
                ' This reads the state after the toggle, so it reports the new value.
                Call EchoString(ActEdt, "DS> " & "Viewport is now " & IIf(XVP.Locked, "Locked", "Unlocked"), True)
                acTrans.Commit()
            End Using
        End If
    End Sub
End Module
