Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Prompt helpers on the active editor. Entity ids are legacy Long ids (handle values). A
''' prompt answered with Escape returns False, an empty list or an empty string.
''' </summary>
Public Module AcdApp

    ''' <summary>
    ''' Asks for a point, rubber-banded from BasPnt when UseBas. With AlwNon an empty answer also
    ''' returns True and leaves OutPnt with NaN coordinates.
    ''' </summary>
    Public Function PmtGetPoint(ByVal PmtStr As String, ByVal BasPnt As PointX, ByRef OutPnt As PointX, ByVal UseBas As Boolean, ByVal AlwNon As Boolean) As Boolean
        Dim PntOpt As New PromptPointOptions(vbLf & PmtStr) With {.UseBasePoint = UseBas, .BasePoint = XYZ2P3D(BasPnt), .AllowNone = AlwNon}
        Dim PntRes As PromptPointResult = ActEdt().GetPoint(PntOpt)
        If PntRes.Status = PromptStatus.OK Then
            OutPnt = P3D2XYZ(PntRes.Value)
            Return True
        End If
        If PntRes.Status = PromptStatus.None AndAlso AlwNon Then
            OutPnt = New PointX(Double.NaN, Double.NaN, Double.NaN)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Asks for one entity whose DXF name is in TypFil (comma separated, "*" or "" for any),
    ''' asking again with RejMsg (or a default message) after a pick of another type. Gives its
    ''' id and the picked point.
    ''' </summary>
    Public Function PmtGetObject(ByVal PmtStr As String, ByRef ObjHnd As Long, ByRef PckPnt As PointX, ByVal TypFil As String, ByVal RejMsg As String) As Boolean
        Dim TypLst As List(Of String) = UCase(TypFil).Split(","c).Select(Function(TypNam) TypNam.Trim).ToList
        Do
            Dim EntRes As PromptEntityResult = ActEdt().GetEntity(New PromptEntityOptions(vbLf & PmtStr))
            If EntRes.Status <> PromptStatus.OK Then Return False
            Dim DxfNam As String = EntRes.ObjectId.ObjectClass.DxfName
            If TypLst.Contains("*") OrElse TypLst.Contains("") OrElse TypLst.Contains(DxfNam) Then
                ObjHnd = EntRes.ObjectId.Handle.Value
                PckPnt = P3D2XYZ(EntRes.PickedPoint)
                Return True
            End If
            ActEdt().WriteMessage(vbLf & If(String.IsNullOrEmpty(RejMsg), "DS> Select " & TypFil & " only !", RejMsg))
        Loop
    End Function

    ' The selection filter made of parallel DXF codes and values.
    Private Function AcdFilter(ByVal FltTyp() As Short, ByVal FltVal() As Object) As SelectionFilter
        Dim FltLst As New List(Of TypedValue)
        For Idx As Integer = 0 To FltTyp.Length - 1
            FltLst.Add(New TypedValue(FltTyp(Idx), FltVal(Idx)))
        Next
        Return New SelectionFilter(FltLst.ToArray)
    End Function

    Private Function AcdIds(ByVal SelRes As PromptSelectionResult) As List(Of Long)
        If SelRes.Status <> PromptStatus.OK Then Return New List(Of Long)
        Return SelRes.Value.GetObjectIds.Select(Function(Oid) Oid.Handle.Value).ToList
    End Function

    ''' <summary>Asks for a selection filtered by the DXF codes and values; gives the ids.</summary>
    Public Function PmtGetSelection(ByVal PmtStr As String, ByVal FltTyp() As Short, ByVal FltVal() As Object) As List(Of Long)
        Dim SelOpt As New PromptSelectionOptions With {.MessageForAdding = vbLf & PmtStr}
        Return AcdIds(ActEdt().GetSelection(SelOpt, AcdFilter(FltTyp, FltVal)))
    End Function

    ''' <summary>
    ''' Selects without asking: SelMod "CP" takes what crosses the polygon SelPts, any other mode
    ''' everything in the drawing that passes the filter.
    ''' </summary>
    Public Function GetSelectSetX(ByVal FltTyp() As Short, ByVal FltVal() As Object, ByVal SelMod As String, ByVal SelPts As IEnumerable(Of PointX)) As List(Of Long)
        If UCase(SelMod) = "CP" Then
            Return AcdIds(ActEdt().SelectCrossingPolygon(New Point3dCollection(SelPts.Select(Function(SelPnt) XYZ2P3D(SelPnt)).ToArray), AcdFilter(FltTyp, FltVal)))
        End If
        Return AcdIds(ActEdt().SelectAll(AcdFilter(FltTyp, FltVal)))
    End Function

    ''' <summary>Asks for a string (spaces allowed); an empty answer takes StrDef when given.</summary>
    Public Function PmtGetString(ByVal PmtStr As String, ByVal StrDef As String, ByRef StrOut As String) As Boolean
        Dim StrOpt As New PromptStringOptions(vbLf & PmtStr) With {.AllowSpaces = True}
        If Not String.IsNullOrEmpty(StrDef) Then StrOpt.DefaultValue = StrDef
        Dim StrRes As PromptResult = ActEdt().GetString(StrOpt)
        If StrRes.Status <> PromptStatus.OK Then Return False
        StrOut = StrRes.StringResult
        Return True
    End Function

    ''' <summary>
    ''' Asks for one of the space separated keywords and returns it. An empty answer returns
    ''' KeyDef (allowed when KeyDef is given or AlwNon); Escape returns "".
    ''' </summary>
    Public Function PmtGetKeyWord(ByVal PmtStr As String, ByVal KeyLst As String, ByVal KeyDef As String, ByVal AlwNon As Boolean) As String
        Dim KeyOpt As New PromptKeywordOptions(vbLf & PmtStr) With {.AllowNone = AlwNon OrElse Not String.IsNullOrEmpty(KeyDef)}
        For Each KeyWrd As String In KeyLst.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            KeyOpt.Keywords.Add(KeyWrd)
        Next
        If Not String.IsNullOrEmpty(KeyDef) Then KeyOpt.Keywords.Default = KeyDef
        Dim KeyRes As PromptResult = ActEdt().GetKeywords(KeyOpt)
        Select Case KeyRes.Status
            Case PromptStatus.OK : Return KeyRes.StringResult
            Case PromptStatus.None : Return If(KeyDef, "")
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>Asks for a whole number; an empty answer takes IntDef.</summary>
    Public Function PmtGetInteger(ByVal PmtStr As String, ByVal IntDef As Integer, ByRef IntOut As Short) As Boolean
        Dim IntRes As PromptIntegerResult = ActEdt().GetInteger(New PromptIntegerOptions(vbLf & PmtStr) With {.DefaultValue = IntDef})
        If IntRes.Status <> PromptStatus.OK Then Return False
        IntOut = CShort(IntRes.Value)
        Return True
    End Function

    ''' <summary>Asks for a number; an empty answer takes DblDef.</summary>
    Public Function PmtGetReal(ByVal PmtStr As String, ByVal DblDef As Double, ByRef DblOut As Double) As Boolean
        Dim DblRes As PromptDoubleResult = ActEdt().GetDouble(New PromptDoubleOptions(vbLf & PmtStr) With {.DefaultValue = DblDef})
        If DblRes.Status <> PromptStatus.OK Then Return False
        DblOut = DblRes.Value
        Return True
    End Function

End Module
