Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>General commands: registered application ids and point files.</summary>
Public Module GenCmdUtils

    ''' <summary>Each registered application name with the objects of every block (model, layouts, blocks) that carry its extended data.</summary>
    Friend Function AppIdUsers(ByVal Trx As Transaction, ByVal Dbs As Database) As Dictionary(Of String, List(Of ObjectId))
        Dim UseDic As New Dictionary(Of String, List(Of ObjectId))(StringComparer.OrdinalIgnoreCase)
        For Each AppOid As ObjectId In CType(Trx.GetObject(Dbs.RegAppTableId, OpenMode.ForRead), RegAppTable)
            UseDic(CType(Trx.GetObject(AppOid, OpenMode.ForRead), RegAppTableRecord).Name) = New List(Of ObjectId)
        Next
        For Each BlkOid As ObjectId In CType(Trx.GetObject(Dbs.BlockTableId, OpenMode.ForRead), BlockTable)
            For Each EntOid As ObjectId In CType(Trx.GetObject(BlkOid, OpenMode.ForRead), BlockTableRecord)
                Dim XdaBuf As ResultBuffer = Trx.GetObject(EntOid, OpenMode.ForRead).XData
                If XdaBuf Is Nothing Then Continue For
                For Each TypVal As TypedValue In XdaBuf
                    If TypVal.TypeCode = 1001 AndAlso UseDic.ContainsKey(CStr(TypVal.Value)) Then UseDic(CStr(TypVal.Value)).Add(EntOid)
                Next
            Next
        Next
        Return UseDic
    End Function

    ''' <summary>GenAidLst: lists the registered application names, each with the number of objects holding its data.</summary>
    Public Sub AppIdList()
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction()
            Dim UseDic As Dictionary(Of String, List(Of ObjectId)) = AppIdUsers(Trx, ActDbs)
            For Each AppNam As String In UseDic.Keys.OrderBy(Function(Nam) Nam)
                EchoString(ActEdt, "DS> " & AppNam & " [" & UseDic(AppNam).Count & " Object(s)]")
            Next
            EchoString(ActEdt, "DS> " & UseDic.Count & " Application Id(s)")
            Trx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' GenPtsImp: a point for each line "x,y[,z]" (comma, tab or space between) of a chosen text file, in model
    ''' space; lines that do not read as a point are counted as skipped.
    ''' </summary>
    Public Sub PointFile()
        Dim PntFil As String
        Using OpnDlg As New OpenFileDialog With {.Filter = "Point Files (*.txt;*.csv;*.xyz)|*.txt;*.csv;*.xyz|All Files (*.*)|*.*", .Title = "Select Point File"}
            If OpnDlg.ShowDialog() <> DialogResult.OK Then Exit Sub
            PntFil = OpnDlg.FileName
        End Using
        Dim PntCnt As Integer = 0, SkpCnt As Integer = 0
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction()
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
            For Each LinStr As String In File.ReadAllLines(PntFil)
                Dim CrdVal As Double() = Nothing
                Dim CrdStr As String() = LinStr.Split({","c, ControlChars.Tab, " "c}, StringSplitOptions.RemoveEmptyEntries)
                If CrdStr.Length >= 2 AndAlso CrdStr.Length <= 3 AndAlso CrdStr.All(Function(Crd) Double.TryParse(Crd, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Nothing)) Then
                    CrdVal = CrdStr.Select(Function(Crd) Double.Parse(Crd, Globalization.CultureInfo.InvariantCulture)).ToArray
                End If
                If CrdVal Is Nothing Then
                    If LinStr.Trim <> "" Then SkpCnt += 1
                    Continue For
                End If
                Dim NewPnt As New DBPoint(New Point3d(CrdVal(0), CrdVal(1), If(CrdVal.Length = 3, CrdVal(2), 0)))
                MdlSpc.AppendEntity(NewPnt)
                Trx.AddNewlyCreatedDBObject(NewPnt, True)
                PntCnt += 1
            Next
            Trx.Commit()
        End Using
        EchoString(ActEdt, "DS> " & PntCnt & " Point(s) Imported" & If(SkpCnt > 0, ", " & SkpCnt & " Line(s) Skipped", ""))
    End Sub

End Module
