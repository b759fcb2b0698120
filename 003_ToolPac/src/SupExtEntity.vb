Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>Entity helpers: text of annotations, points, breaking, colour and properties.</summary>
Public Module SupExtEntity

    ''' <summary>
    ''' Splits a curve at the given points that lie on it and adds the pieces to its space, erasing
    ''' the original when EraOrg is True. Returns the pieces' ids, none when nothing was split.
    ''' </summary>
    <Extension()> Public Function Break(ByVal EntObj As Entity, ByVal BrkPts As List(Of Point3d), ByVal EraOrg As Boolean) As List(Of ObjectId)
        Dim NewIds As New List(Of ObjectId)
        Dim CrvObj As Curve = TryCast(EntObj, Curve)
        If CrvObj Is Nothing Then Return NewIds
        Dim ParLst As New List(Of Double)
        For Each BrkPnt As Point3d In BrkPts
            Try
                ParLst.Add(CrvObj.GetParameterAtPoint(BrkPnt))
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' A point off the curve is skipped.
            End Try
        Next
        If ParLst.Count = 0 Then Return NewIds
        Dim PceCol As DBObjectCollection = CrvObj.GetSplitCurves(New DoubleCollection(ParLst.ToArray()))
        ' An open curve cut only at its ends comes back whole.
        If PceCol.Count < 2 AndAlso Not CrvObj.Closed Then
            For Each PceObj As DBObject In PceCol : PceObj.Dispose() : Next
            Return NewIds
        End If
        Dim OwnBtr As BlockTableRecord = DirectCast(CrvObj.OwnerId.GetObject(OpenMode.ForWrite), BlockTableRecord)
        Dim WrkTrn As Transaction = CrvObj.Database.TransactionManager.TopTransaction
        For Each PceEnt As Entity In PceCol
            NewIds.Add(OwnBtr.AppendEntity(PceEnt))
            WrkTrn.AddNewlyCreatedDBObject(PceEnt, True)
        Next
        If EraOrg Then CrvObj.UpgradeOpen() : CrvObj.Erase()
        Return NewIds
    End Function

    ''' <summary>
    ''' The text of an annotation: with format codes when Raw is True (MText contents), else plain.
    ''' Empty for objects without text.
    ''' </summary>
    Public Function GetText(ByVal EntObj As DBObject, ByVal Raw As Boolean) As String
        Select Case True
            Case TypeOf EntObj Is MText : Return If(Raw, DirectCast(EntObj, MText).Contents, DirectCast(EntObj, MText).Text)
            Case TypeOf EntObj Is DBText : Return DirectCast(EntObj, DBText).TextString
            Case TypeOf EntObj Is Dimension : Return DirectCast(EntObj, Dimension).DimensionText
            Case TypeOf EntObj Is MLeader AndAlso DirectCast(EntObj, MLeader).ContentType = ContentType.MTextContent
                Return GetText(DirectCast(EntObj, MLeader).MText, Raw)
            Case TypeOf EntObj Is FeatureControlFrame : Return DirectCast(EntObj, FeatureControlFrame).Text
        End Select
        Return String.Empty
    End Function

    ''' <summary>Whether GetText and SetText apply to the entity.</summary>
    Public Function HasText(ByVal EntObj As Entity) As Boolean
        Return TypeOf EntObj Is MText OrElse TypeOf EntObj Is DBText OrElse TypeOf EntObj Is Dimension OrElse TypeOf EntObj Is FeatureControlFrame OrElse
            (TypeOf EntObj Is MLeader AndAlso DirectCast(EntObj, MLeader).ContentType = ContentType.MTextContent)
    End Function

    ''' <summary>Replaces the text of an annotation (MText contents may carry format codes).</summary>
    Public Sub SetText(ByVal EntObj As Entity, ByVal TxtStr As String)
        Select Case True
            Case TypeOf EntObj Is MText : DirectCast(EntObj, MText).Contents = TxtStr
            Case TypeOf EntObj Is DBText : DirectCast(EntObj, DBText).TextString = TxtStr
            Case TypeOf EntObj Is Dimension : DirectCast(EntObj, Dimension).DimensionText = TxtStr
            Case TypeOf EntObj Is FeatureControlFrame : DirectCast(EntObj, FeatureControlFrame).Text = TxtStr
            Case TypeOf EntObj Is MLeader
                Dim MtxObj As MText = DirectCast(EntObj, MLeader).MText
                MtxObj.Contents = TxtStr : DirectCast(EntObj, MLeader).MText = MtxObj
        End Select
    End Sub

    ''' <summary>Whether the entity is closed: a closed curve or multiline.</summary>
    Public Function IsClosed(ByVal EntObj As Entity) As Boolean
        If TypeOf EntObj Is Curve Then Return DirectCast(EntObj, Curve).Closed
        Return TypeOf EntObj Is Mline AndAlso DirectCast(EntObj, Mline).IsClosed
    End Function

    ''' <summary>Whether the entity is a curve, so it has a length and points along it.</summary>
    Public Function IsLinear(ByVal EntObj As Entity) As Boolean
        Return TypeOf EntObj Is Curve
    End Function

    ''' <summary>
    ''' The entity's points as PntPrm asks: those of a curve (see SupExtCurve.Points), the vertices
    ''' of a multiline, 3D face or solid (in outline order), the position of a point or insert.
    ''' </summary>
    <Extension()> Public Function Points(ByVal EntObj As Entity, Optional ByVal PntPrm As PointParms = Nothing) As List(Of Point3d)
        Dim PntLst As New List(Of Point3d)
        Select Case True
            Case TypeOf EntObj Is Curve : Return SupExtCurve.Points(DirectCast(EntObj, Curve), PntPrm)
            Case TypeOf EntObj Is Mline
                For VtxIdx As Integer = 0 To DirectCast(EntObj, Mline).NumberOfVertices - 1 : PntLst.Add(DirectCast(EntObj, Mline).VertexAt(VtxIdx)) : Next
            Case TypeOf EntObj Is Face
                For VtxIdx As Short = 0 To 3 : PntLst.Add(DirectCast(EntObj, Face).GetVertexAt(VtxIdx)) : Next
            Case TypeOf EntObj Is Solid
                ' A solid's corners run 0-1-3-2 around its outline.
                For Each VtxIdx As Short In {0S, 1S, 3S, 2S} : PntLst.Add(DirectCast(EntObj, Solid).GetPointAt(VtxIdx)) : Next
            Case TypeOf EntObj Is DBPoint : PntLst.Add(DirectCast(EntObj, DBPoint).Position)
            Case TypeOf EntObj Is BlockReference : PntLst.Add(DirectCast(EntObj, BlockReference).Position)
        End Select
        Return PntLst
    End Function

    ''' <summary>The public properties of the entity's type, less those named in ExcLst.</summary>
    Public Function PropertyList(ByVal EntObj As Entity, ByVal ExcLst As List(Of String)) As List(Of Reflection.PropertyInfo)
        Return EntObj.GetType.GetProperties().Where(Function(PrpInf) Not ExcLst.Contains(PrpInf.Name)).ToList()
    End Function

    ''' <summary>The colour the entity shows: its own, its layer's when by layer; by block shows as white.</summary>
    Public Function TrueColor(ByVal EntObj As Entity) As System.Drawing.Color
        Dim UseCol As Autodesk.AutoCAD.Colors.Color = EntObj.Color
        If UseCol.IsByLayer Then UseCol = DirectCast(EntObj.LayerId.GetObject(OpenMode.ForRead), LayerTableRecord).Color
        Return UseCol.ColorValue
    End Function

    ''' <summary>Re-evaluates the entity's field, so its text shows the current value.</summary>
    Public Sub Update(ByVal EntObj As Entity)
        If EntObj.HasFields Then DirectCast(EntObj.GetField().GetObject(OpenMode.ForWrite), Field).Evaluate()
    End Sub

End Module
