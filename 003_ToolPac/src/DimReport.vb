Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Report of the dimension styles of the drawing: for each style, how many dimensions of model space and the layouts
''' use it and how many of those have their measurement replaced by text.
''' </summary>
Public Class DimReport

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Dim Dbs As Database = SupExtDatabase.ActDbs
        ' Each style name maps to {total, overridden}. Keys ignore case, so names that differ only
        ' in case share one row, and sorting yields alphabetical rows.
        Dim StyCnt As New SortedDictionary(Of String, Integer())(StringComparer.OrdinalIgnoreCase)
        Using Trn As Transaction = Dbs.TransactionManager.StartTransaction
            For Each StyOid As ObjectId In CType(Trn.GetObject(Dbs.DimStyleTableId, OpenMode.ForRead), DimStyleTable)
                ' Every style in the table gets a row, so unused styles still appear with 0 and 0.
                StyCnt(CType(Trn.GetObject(StyOid, OpenMode.ForRead), DimStyleTableRecord).Name) = {0, 0}
            Next
            For Each BlkOid As ObjectId In CType(Trn.GetObject(Dbs.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim BlkRec As BlockTableRecord = Trn.GetObject(BlkOid, OpenMode.ForRead)
                ' Only layout blocks (model space and paper layouts) are scanned, so dimensions
                ' inside block definitions are not counted.
                If Not BlkRec.IsLayout Then Continue For
                For Each EntOid As ObjectId In BlkRec
                    Dim WrkDim As Dimension = TryCast(Trn.GetObject(EntOid, OpenMode.ForRead), Dimension)
                    If WrkDim Is Nothing Then Continue For
                    ' A dimension whose style name is not in the table still gets its own row.
                    If Not StyCnt.ContainsKey(WrkDim.DimensionStyleName) Then StyCnt(WrkDim.DimensionStyleName) = {0, 0}
                    StyCnt(WrkDim.DimensionStyleName)(0) += 1
                    ' This is the same test the flag command uses: "<> TYP" keeps the measurement
                    ' and is not counted, while "1200" replaces it and is counted.
                    If WrkDim.DimensionText <> "" AndAlso Not WrkDim.DimensionText.Contains("<>") Then StyCnt(WrkDim.DimensionStyleName)(1) += 1
                Next
            Next
            Trn.Commit()
        End Using
        For Each StyPar As KeyValuePair(Of String, Integer()) In StyCnt
            ' Columns are style name, total count and overridden count.
            RepGrd.Rows.Add(StyPar.Key, StyPar.Value(0), StyPar.Value(1))
        Next
    End Sub

End Class
