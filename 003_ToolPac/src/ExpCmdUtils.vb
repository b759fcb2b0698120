Imports System.Globalization
Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Exports of the drawing's objects to graphics files.
''' </summary>
Public Module ExpCmdUtils

    ''' <summary>
    ''' Writes the selected objects to an SVG file the user names: each object's outline points (SupExtEntity.Points,
    ''' arcs followed) as a polygon when closed, else a polyline, stroked in its colour; Y points down in SVG, so the
    ''' drawing's Y is negated, and the view box holds all the points. Objects with fewer than two points are left out.
    ''' </summary>
    Public Sub SvgExport()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")
        SupExtEditor.ActEdt().WriteMessage(vbLf & "DS> Select Objects to Export ...")
        Dim SSpRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection()
        If SSpRes.Status <> PromptStatus.OK Then Exit Sub
        Using SavDlg As New SaveFileDialog With {.Filter = "Scalable Vector Graphics (*.svg)|*.svg", .Title = "Export Graphics File"}
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim SvgLin As New List(Of String), AllPnt As New List(Of Point3d)
            Dim NumFmt As Func(Of Double, String) = Function(NumVal) NumVal.ToString("0.######", CultureInfo.InvariantCulture)
            Using ActTra As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction
                For Each EntOid As ObjectId In SSpRes.Value.GetObjectIds
                    Dim EntObj As Entity = EntOid.GetObject(OpenMode.ForRead)
                    Dim EntPnt As List(Of Point3d) = SupExtEntity.Points(EntObj, New PointParms(-1))
                    If EntPnt.Count < 2 Then Continue For
                    AllPnt.AddRange(EntPnt)
                    Dim IsShut As Boolean = (TypeOf EntObj Is Curve AndAlso DirectCast(EntObj, Curve).Closed) OrElse TypeOf EntObj Is Solid OrElse TypeOf EntObj Is Face
                    SvgLin.Add("<" & If(IsShut, "polygon", "polyline") & " fill=""none"" stroke=""#" & (SupExtEntity.TrueColor(EntObj).ToArgb And &HFFFFFF).ToString("x6") & _
                        """ points=""" & String.Join(" ", EntPnt.Select(Function(EntVtx) NumFmt(EntVtx.X) & "," & NumFmt(-EntVtx.Y))) & """/>")
                Next
                ActTra.Commit()
            End Using
            If AllPnt.Count = 0 Then SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> No Exportable Objects Selected !!!", True) : Exit Sub
            Dim MinX As Double = AllPnt.Min(Function(P) P.X), MaxX As Double = AllPnt.Max(Function(P) P.X)
            Dim MinY As Double = AllPnt.Min(Function(P) P.Y), MaxY As Double = AllPnt.Max(Function(P) P.Y)
            SvgLin.Insert(0, "<svg xmlns=""http://www.w3.org/2000/svg"" viewBox=""" & NumFmt(MinX) & " " & NumFmt(-MaxY) & " " & NumFmt(MaxX - MinX) & " " & NumFmt(MaxY - MinY) & """>")
            SvgLin.Add("</svg>")
            File.WriteAllLines(SavDlg.FileName, SvgLin)
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> " & (SvgLin.Count - 2) & " Object(s) Exported to " & SavDlg.FileName, True)
        End Using
    End Sub

End Module
