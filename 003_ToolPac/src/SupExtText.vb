Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>Text and multiline text: contents, fields, outlines and conversions.</summary>
Public Module SupExtText

    ''' <summary>One line of text placed on its own: what a vector font needs to draw it.</summary>
    Public Class TextFragment
        ''' <summary>Attachment point, 1 top left to 9 bottom right.</summary>
        Public AliVal As Integer
        Public LocPnt As Point3d
        ''' <summary>Rotation in radians.</summary>
        Public RotAng As Double
        Public TxtHgt As Double
        Public TxtStr As String
    End Class

    ''' <summary>Sets the contents; line breaks become paragraph codes (\P).</summary>
    Public Sub SetContents(ByVal MtxObj As MText, ByVal TxtStr As String)
        MtxObj.Contents = TxtStr.Replace(vbCrLf, "\P").Replace(vbLf, "\P")
    End Sub

    ''' <summary>Makes the text a field with the given code, such as %&lt;\AcObjProp ...&gt;%, and evaluates it.</summary>
    Public Sub SetTextAsField(ByVal MtxObj As MText, ByVal FldCod As String)
        Dim FldObj As New Field(FldCod)
        MtxObj.SetField(FldObj)
        MtxObj.Database.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(FldObj, True)
        SupExtEntity.Update(MtxObj)
    End Sub

    ''' <summary>
    ''' The text's four corners: lower left, upper left, upper right, lower right, turned with the
    ''' text.
    ''' </summary>
    Public Function Boundary(ByVal TxtEnt As Entity) As List(Of Point3d)
        Dim BasPnt As Point3d, RotAng As Double
        If TypeOf TxtEnt Is MText Then
            BasPnt = DirectCast(TxtEnt, MText).Location : RotAng = DirectCast(TxtEnt, MText).Rotation
        Else
            BasPnt = DirectCast(TxtEnt, DBText).Position : RotAng = DirectCast(TxtEnt, DBText).Rotation
        End If
        ' The extents of an unturned copy are its box; the corners are turned back.
        Dim RotMat As Matrix3d = Matrix3d.Rotation(RotAng, Vector3d.ZAxis, BasPnt)
        Using TmpEnt As Entity = DirectCast(TxtEnt.Clone(), Entity)
            TmpEnt.TransformBy(RotMat.Inverse())
            Dim MinPnt As Point3d = TmpEnt.GeometricExtents.MinPoint, MaxPnt As Point3d = TmpEnt.GeometricExtents.MaxPoint
            Dim CorLst As New List(Of Point3d) From {MinPnt, New Point3d(MinPnt.X, MaxPnt.Y, MinPnt.Z), MaxPnt, New Point3d(MaxPnt.X, MinPnt.Y, MinPnt.Z)}
            Return CorLst.Select(Function(CorPnt) CorPnt.TransformBy(RotMat)).ToList()
        End Using
    End Function

    ''' <summary>
    ''' Each non-blank line of the text as a fragment hung from its top at the text's left, center
    ''' or right, lines 5/3 of the height apart.
    ''' </summary>
    Public Function ToFragments(ByVal MtxObj As MText) As List(Of TextFragment)
        Dim FrgLst As New List(Of TextFragment)
        Dim CorLst As List(Of Point3d) = Boundary(MtxObj)
        Dim ColIdx As Integer = (CInt(If(MtxObj.Attachment = AttachmentPoint.TopMid, AttachmentPoint.TopCenter, MtxObj.Attachment)) - 1) Mod 3
        Dim RotAng As Double = MtxObj.Rotation
        Dim DirVec As New Vector3d(Math.Cos(RotAng), Math.Sin(RotAng), 0), UpsVec As New Vector3d(-Math.Sin(RotAng), Math.Cos(RotAng), 0)
        Dim ColPnt As Point3d = CorLst(1) + DirVec * (CorLst(1).DistanceTo(CorLst(2)) * ColIdx / 2)
        Dim TxtLin() As String = MtxObj.Text.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
        For LinIdx As Integer = 0 To TxtLin.Length - 1
            If TxtLin(LinIdx).Trim = "" Then Continue For
            FrgLst.Add(New TextFragment With {.AliVal = 1 + ColIdx, .LocPnt = ColPnt - UpsVec * (LinIdx * MtxObj.TextHeight * 5 / 3),
                       .RotAng = RotAng, .TxtHgt = MtxObj.TextHeight, .TxtStr = TxtLin(LinIdx)})
        Next
        Return FrgLst
    End Function

    ''' <summary>An MText (not in the database) with the text's contents, placement and properties.</summary>
    Public Function ToMtext(ByVal TxtEnt As Entity) As MText
        If TypeOf TxtEnt Is AttributeReference Then Return SupExtAttributeRef.ToMtext(DirectCast(TxtEnt, AttributeReference))
        Dim TxtObj As DBText = DirectCast(TxtEnt, DBText)
        Dim MtxObj As New MText : MtxObj.SetPropertiesFrom(TxtObj)
        MtxObj.Contents = TxtObj.TextString : MtxObj.TextHeight = TxtObj.Height
        MtxObj.Rotation = TxtObj.Rotation : MtxObj.TextStyleId = TxtObj.TextStyleId
        ' The justification's row and column give the attachment; base-line text sits on the bottom row.
        Dim ColIdx As Integer = If(TxtObj.HorizontalMode = TextHorizontalMode.TextLeft, 0, If(TxtObj.HorizontalMode = TextHorizontalMode.TextRight, 2, 1))
        Dim RowIdx As Integer = If(TxtObj.VerticalMode = TextVerticalMode.TextTop, 0, If(TxtObj.VerticalMode = TextVerticalMode.TextVerticalMid, 1, 2))
        MtxObj.Attachment = CType(RowIdx * 3 + ColIdx + 1, AttachmentPoint)
        Dim IsLbs As Boolean = TxtObj.HorizontalMode = TextHorizontalMode.TextLeft AndAlso TxtObj.VerticalMode = TextVerticalMode.TextBase
        MtxObj.Location = If(IsLbs, TxtObj.Position, TxtObj.AlignmentPoint)
        Return MtxObj
    End Function

    ''' <summary>One text (not in the database) for each non-blank line of the MText, with its properties.</summary>
    Public Function ToText(ByVal MtxObj As MText) As List(Of DBText)
        Dim TxtLst As New List(Of DBText)
        For Each TxtFrg As TextFragment In ToFragments(MtxObj)
            Dim TxtObj As New DBText : TxtObj.SetPropertiesFrom(MtxObj)
            TxtObj.TextString = TxtFrg.TxtStr : TxtObj.Height = TxtFrg.TxtHgt : TxtObj.Rotation = TxtFrg.RotAng
            TxtObj.TextStyleId = MtxObj.TextStyleId : TxtObj.Justify = CType(TxtFrg.AliVal, AttachmentPoint)
            TxtObj.Position = TxtFrg.LocPnt : TxtObj.AlignmentPoint = TxtFrg.LocPnt
            TxtLst.Add(TxtObj)
        Next
        Return TxtLst
    End Function

End Module
