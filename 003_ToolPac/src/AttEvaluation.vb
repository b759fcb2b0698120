Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Palette that evaluates one attribute over the inserts of the current space: how many hold it, and of the numeric
''' values their sum, lowest, highest and average. The tag list offers the tags found there.
''' </summary>
Public Class AttEvaluation

    ''' <summary>The attributes of the inserts in the current space, read in the open transaction.</summary>
    Private Function SpaceAtts(ByVal WrkTrn As Transaction) As IEnumerable(Of AttributeReference)
        Return CType(WrkTrn.GetObject(SupExtDatabase.ActDbs.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).
            Select(Function(EntOid) WrkTrn.GetObject(EntOid, OpenMode.ForRead)).OfType(Of BlockReference).
            SelectMany(Function(BlkRef) BlkRef.AttributeCollection.Cast(Of ObjectId)).Select(Function(AttOid) CType(WrkTrn.GetObject(AttOid, OpenMode.ForRead), AttributeReference)).ToList
    End Function

    Private Sub TagLst_DropDown(sender As Object, e As EventArgs) Handles TagLst.DropDown
        TagLst.Items.Clear()
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            TagLst.Items.AddRange(SpaceAtts(WrkTrn).Select(Function(AttRef) AttRef.Tag).Distinct.OrderBy(Function(TagStr) TagStr).ToArray)
        End Using
    End Sub

    Private Sub EvaBtn_Click(sender As Object, e As EventArgs) Handles EvaBtn.Click
        ResLst.Items.Clear()
        Dim ValLst As New List(Of String)
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ValLst = SpaceAtts(WrkTrn).Where(Function(AttRef) String.Equals(AttRef.Tag, TagLst.Text.Trim, StringComparison.OrdinalIgnoreCase)).Select(Function(AttRef) AttRef.TextString).ToList
        End Using
        Dim NumLst As New List(Of Double), NumVal As Double
        For Each ValStr As String In ValLst
            If Double.TryParse(ValStr, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, NumVal) Then NumLst.Add(NumVal)
        Next
        ResLst.Items.Add("Count: " & ValLst.Count)
        ResLst.Items.Add("Numeric: " & NumLst.Count)
        If NumLst.Count = 0 Then Exit Sub
        ResLst.Items.Add("Sum: " & NumLst.Sum.ToString(Globalization.CultureInfo.InvariantCulture))
        ResLst.Items.Add("Minimum: " & NumLst.Min.ToString(Globalization.CultureInfo.InvariantCulture))
        ResLst.Items.Add("Maximum: " & NumLst.Max.ToString(Globalization.CultureInfo.InvariantCulture))
        ResLst.Items.Add("Average: " & NumLst.Average.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

End Class
