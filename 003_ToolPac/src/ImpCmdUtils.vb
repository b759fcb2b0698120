Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Command bodies that bring outside files into the active drawing.
''' </summary>
Public Module ImpCmdUtils

    ''' <summary>
    ''' Draws the shapes of a chosen shape file (.shp) in model space on a layer named for the file: points as points,
    ''' each part of a line or polygon shape as a polyline (closed for a polygon ring). The matching record of the .dbf
    ''' beside it goes on each entity as XData, one "FIELD=value" string per field. Z and M values are not read.
    ''' </summary>
    Public Sub ShapeFile()
        Dim ShpNam As String
        Using FilDia As New OpenFileDialog With {.Filter = "Shape Files (*.shp)|*.shp", .Title = "Select Shape File"}
            If FilDia.ShowDialog() <> DialogResult.OK Then Exit Sub
            ShpNam = FilDia.FileName
        End Using
        Dim DbfRec As List(Of List(Of String)) = ReadDbf(Path.ChangeExtension(ShpNam, ".dbf"))
        Dim LayNam As String = Path.GetFileNameWithoutExtension(ShpNam)
        Dim ShpCnt As Integer = 0
        Using ActTra As Transaction = ActDbs().TransactionManager.StartTransaction, ShpRdr As New BinaryReader(File.OpenRead(ShpNam))
            Dim MdlSpc As BlockTableRecord = ModelSpace(ActDbs(), OpenMode.ForWrite)
            LayerAdd(ActDbs(), LayNam, 7)
            Dim AppTbl As RegAppTable = ActTra.GetObject(ActDbs().RegAppTableId, OpenMode.ForWrite)
            If Not AppTbl.Has("ToolPac") Then
                Dim AppRec As New RegAppTableRecord With {.Name = "ToolPac"}
                AppTbl.Add(AppRec)
                ActTra.AddNewlyCreatedDBObject(AppRec, True)
            End If
            ' A 100 byte file header, then records: number and length (16 bit words) big-endian, the rest little-endian.
            ShpRdr.BaseStream.Position = 100
            Dim RecIdx As Integer = 0
            While ShpRdr.BaseStream.Position + 8 <= ShpRdr.BaseStream.Length
                ShpRdr.ReadInt32()
                Dim RecLen As Byte() = ShpRdr.ReadBytes(4)
                Dim RecEnd As Long = ShpRdr.BaseStream.Position + 2L * ((CInt(RecLen(0)) << 24) Or (CInt(RecLen(1)) << 16) Or (CInt(RecLen(2)) << 8) Or RecLen(3))
                Dim NewEnt As New List(Of Entity)
                ' 1, 11, 21 point; 3, 13, 23 line; 5, 15, 25 polygon; 8, 18, 28 multipoint; 0 null
                Dim ShpTyp As Integer = ShpRdr.ReadInt32() Mod 10
                If ShpTyp = 1 Then
                    NewEnt.Add(New DBPoint(New Point3d(ShpRdr.ReadDouble(), ShpRdr.ReadDouble(), 0)))
                ElseIf ShpTyp = 3 OrElse ShpTyp = 5 OrElse ShpTyp = 8 Then
                    ShpRdr.ReadBytes(32)
                    Dim PrtCnt As Integer = If(ShpTyp = 8, 0, ShpRdr.ReadInt32())
                    Dim PntCnt As Integer = ShpRdr.ReadInt32()
                    Dim PrtBeg As New List(Of Integer)
                    For PrtIdx As Integer = 1 To PrtCnt : PrtBeg.Add(ShpRdr.ReadInt32()) : Next
                    Dim PntLst As New List(Of Point2d)
                    For PntIdx As Integer = 1 To PntCnt : PntLst.Add(New Point2d(ShpRdr.ReadDouble(), ShpRdr.ReadDouble())) : Next
                    If ShpTyp = 8 Then
                        NewEnt.AddRange(PntLst.Select(Function(P) New DBPoint(New Point3d(P.X, P.Y, 0))))
                    Else
                        PrtBeg.Add(PntCnt)
                        For PrtIdx As Integer = 0 To PrtCnt - 1
                            Dim NewPly As New Polyline
                            ' A polygon ring repeats its first point at the end: the closed flag stands for it.
                            Dim PrtEnd As Integer = PrtBeg(PrtIdx + 1) - If(ShpTyp = 5, 2, 1)
                            For PntIdx As Integer = PrtBeg(PrtIdx) To PrtEnd
                                NewPly.AddVertexAt(NewPly.NumberOfVertices, PntLst(PntIdx), 0, 0, 0)
                            Next
                            NewPly.Closed = (ShpTyp = 5)
                            NewEnt.Add(NewPly)
                        Next
                    End If
                End If
                For Each ShpEnt As Entity In NewEnt
                    ShpEnt.SetDatabaseDefaults()
                    ShpEnt.Layer = LayNam
                    MdlSpc.AppendEntity(ShpEnt)
                    ActTra.AddNewlyCreatedDBObject(ShpEnt, True)
                    If RecIdx < DbfRec.Count Then
                        Dim XdaBuf As New ResultBuffer(New TypedValue(1001, "ToolPac"))
                        For Each FldVal As String In DbfRec(RecIdx) : XdaBuf.Add(New TypedValue(1000, FldVal)) : Next
                        ShpEnt.XData = XdaBuf
                    End If
                    ShpCnt += 1
                Next
                ShpRdr.BaseStream.Position = RecEnd
                RecIdx += 1
            End While
            ActTra.Commit()
        End Using
        EchoString(ActEdt(), "DS> Total of (" & ShpCnt & ") objects imported to layer " & LayNam & ".", True)
    End Sub

    ''' <summary>
    ''' The records of a dBase table, each as its "FIELD=value" strings (values trimmed); none when the file is missing.
    ''' </summary>
    Private Function ReadDbf(ByVal DbfNam As String) As List(Of List(Of String))
        ReadDbf = New List(Of List(Of String))
        If Not File.Exists(DbfNam) Then Exit Function
        Dim DbfByt As Byte() = File.ReadAllBytes(DbfNam)
        Dim RecCnt As Integer = BitConverter.ToInt32(DbfByt, 4)
        Dim HdrLen As Integer = BitConverter.ToInt16(DbfByt, 8), RecLen As Integer = BitConverter.ToInt16(DbfByt, 10)
        ' Field descriptors of 32 bytes from byte 32 up to the 0Dh mark: name in 11 bytes, length at 16.
        Dim FldNam As New List(Of String), FldLen As New List(Of Integer)
        For FldPos As Integer = 32 To HdrLen - 32 Step 32
            If DbfByt(FldPos) = &HD Then Exit For
            FldNam.Add(Encoding.ASCII.GetString(DbfByt, FldPos, 11).TrimEnd(ChrW(0)))
            FldLen.Add(DbfByt(FldPos + 16))
        Next
        For RecIdx As Integer = 0 To RecCnt - 1
            ' Each record starts with its deletion flag byte.
            Dim RecPos As Integer = HdrLen + RecIdx * RecLen + 1
            Dim RecVal As New List(Of String)
            For FldIdx As Integer = 0 To FldNam.Count - 1
                RecVal.Add(FldNam(FldIdx) & "=" & Encoding.Default.GetString(DbfByt, RecPos, FldLen(FldIdx)).Trim())
                RecPos += FldLen(FldIdx)
            Next
            ReadDbf.Add(RecVal)
        Next
    End Function

    ''' <summary>
    ''' Makes a block, named for the file, of the shapes of a chosen SVG graphic file and inserts it at a picked point:
    ''' lines, rectangles, circles, polylines, polygons and the straight segments of paths (a path stops at its first
    ''' curve). SVG's Y axis runs down, so Y is turned over; one SVG unit is one drawing unit. A block of that name already
    ''' in the drawing is inserted as it is.
    ''' </summary>
    Public Sub VectorBlock()
        Dim SvgNam As String
        Using FilDia As New OpenFileDialog With {.Filter = "Scalable Vector Graphics (*.svg)|*.svg", .Title = "Select Graphic File"}
            If FilDia.ShowDialog() <> DialogResult.OK Then Exit Sub
            SvgNam = FilDia.FileName
        End Using
        Dim PntRes As PromptPointResult = ActEdt().GetPoint(New PromptPointOptions(vbLf & "DS> Insertion Point: "))
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim BlkNam As String = Path.GetFileNameWithoutExtension(SvgNam)
        Using ActTra As Transaction = ActDbs().TransactionManager.StartTransaction
            Dim BlkTbl As BlockTable = ActTra.GetObject(ActDbs().BlockTableId, OpenMode.ForWrite)
            If Not BlkTbl.Has(BlkNam) Then
                Dim NewBlk As New BlockTableRecord With {.Name = BlkNam}
                BlkTbl.Add(NewBlk)
                ActTra.AddNewlyCreatedDBObject(NewBlk, True)
                Dim Num = Function(SvgEle As XElement, AttNam As String) Val(CStr(SvgEle.Attribute(AttNam)))
                For Each SvgEle As XElement In XDocument.Load(SvgNam).Descendants
                    Dim NewEnt As New List(Of Entity)
                    Select Case SvgEle.Name.LocalName
                        Case "line"
                            NewEnt.Add(New Line(New Point3d(Num(SvgEle, "x1"), -Num(SvgEle, "y1"), 0), New Point3d(Num(SvgEle, "x2"), -Num(SvgEle, "y2"), 0)))
                        Case "circle"
                            NewEnt.Add(New Circle(New Point3d(Num(SvgEle, "cx"), -Num(SvgEle, "cy"), 0), Vector3d.ZAxis, Num(SvgEle, "r")))
                        Case "rect"
                            Dim X0 As Double = Num(SvgEle, "x"), Y0 As Double = Num(SvgEle, "y")
                            NewEnt.AddRange(SvgPath("M" & X0 & "," & Y0 & "h" & Num(SvgEle, "width") & "v" & Num(SvgEle, "height") & "H" & X0 & "Z"))
                        Case "polyline", "polygon"
                            NewEnt.AddRange(SvgPath("M" & CStr(SvgEle.Attribute("points")) & If(SvgEle.Name.LocalName = "polygon", "Z", "")))
                        Case "path"
                            NewEnt.AddRange(SvgPath(CStr(SvgEle.Attribute("d"))))
                    End Select
                    For Each SvgEnt As Entity In NewEnt
                        NewBlk.AppendEntity(SvgEnt)
                        ActTra.AddNewlyCreatedDBObject(SvgEnt, True)
                    Next
                Next
            End If
            Dim BlkRef As New BlockReference(PntRes.Value, BlkTbl(BlkNam))
            BlkRef.SetDatabaseDefaults()
            ModelSpace(ActDbs(), OpenMode.ForWrite).AppendEntity(BlkRef)
            ActTra.AddNewlyCreatedDBObject(BlkRef, True)
            ActTra.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' The polylines of the straight commands of SVG path data (M, L, H, V, Z; capitals absolute, small letters
    ''' relative), Y turned over; reading stops at any other command.
    ''' </summary>
    Private Function SvgPath(ByVal PthDat As String) As List(Of Polyline)
        SvgPath = New List(Of Polyline)
        Dim TokLst As List(Of String) = Regex.Matches(If(PthDat, ""), "[A-Za-z]|-?(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?").Cast(Of Match).Select(Function(M) M.Value).ToList
        Dim TokIdx As Integer = 0, CmdChr As String = "", CurPnt As New Point2d(0, 0), CurPly As Polyline = Nothing
        Dim Num = Function() As Double
                      TokIdx += 1
                      Return Val(TokLst(TokIdx - 1))
                  End Function
        While TokIdx < TokLst.Count
            If Char.IsLetter(TokLst(TokIdx), 0) Then CmdChr = TokLst(TokIdx) : TokIdx += 1
            Dim RelPnt As Boolean = CmdChr <> "" AndAlso Char.IsLower(CmdChr, 0) AndAlso CurPly IsNot Nothing
            Select Case CmdChr.ToUpper
                Case "M", "L"
                    Dim PntX As Double = Num(), PntY As Double = Num()
                    CurPnt = If(RelPnt, New Point2d(CurPnt.X + PntX, CurPnt.Y + PntY), New Point2d(PntX, PntY))
                    ' Pairs after a move are lines.
                    If CmdChr.ToUpper = "M" Then CurPly = New Polyline : SvgPath.Add(CurPly) : CmdChr = If(CmdChr = "m", "l", "L")
                Case "H"
                    Dim PntX As Double = Num()
                    CurPnt = New Point2d(If(RelPnt, CurPnt.X + PntX, PntX), CurPnt.Y)
                Case "V"
                    Dim PntY As Double = Num()
                    CurPnt = New Point2d(CurPnt.X, If(RelPnt, CurPnt.Y + PntY, PntY))
                Case "Z"
                    If CurPly IsNot Nothing AndAlso CurPly.NumberOfVertices > 0 Then CurPly.Closed = True : CurPnt = New Point2d(CurPly.GetPoint3dAt(0).X, -CurPly.GetPoint3dAt(0).Y)
                    CmdChr = ""
                    Continue While
                Case Else
                    Exit While
            End Select
            If CurPly IsNot Nothing Then CurPly.AddVertexAt(CurPly.NumberOfVertices, New Point2d(CurPnt.X, -CurPnt.Y), 0, 0, 0)
        End While
    End Function

    ''' <summary>
    ''' Attaches every page of a chosen PDF file as an underlay, side by side to the right of a picked point, at one
    ''' drawing unit per inch of page (72 PDF points). Each page has its own definition, keyed by file name and page.
    ''' </summary>
    Public Sub PdfPages()
        Dim PdfNam As String
        Using FilDia As New OpenFileDialog With {.Filter = "PDF Files (*.pdf)|*.pdf", .Title = "Select PDF File"}
            If FilDia.ShowDialog() <> DialogResult.OK Then Exit Sub
            PdfNam = FilDia.FileName
        End Using
        Dim PntRes As PromptPointResult = ActEdt().GetPoint(New PromptPointOptions(vbLf & "DS> Insertion Point: "))
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PagWid As New List(Of Double)
        Using PdfDoc As UglyToad.PdfPig.PdfDocument = UglyToad.PdfPig.PdfDocument.Open(PdfNam)
            For Each PdfPag As UglyToad.PdfPig.Content.Page In PdfDoc.GetPages() : PagWid.Add(PdfPag.Width / 72) : Next
        End Using
        Using ActTra As Transaction = ActDbs().TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = ModelSpace(ActDbs(), OpenMode.ForWrite)
            Dim PagOff As Double = 0
            For PagIdx As Integer = 1 To PagWid.Count
                Dim DefOid As ObjectId = PdfPageDef(ActTra, Path.GetFileNameWithoutExtension(PdfNam) & " - " & PagIdx, PdfNam, PagIdx)
                Dim NewRef As New PdfReference With {.DefinitionId = DefOid}
                NewRef.SetDatabaseDefaults()
                NewRef.Position = PntRes.Value + New Vector3d(PagOff, 0, 0)
                MdlSpc.AppendEntity(NewRef)
                ActTra.AddNewlyCreatedDBObject(NewRef, True)
                PagOff += PagWid(PagIdx - 1)
            Next
            ActTra.Commit()
        End Using
        EchoString(ActEdt(), "DS> Total of (" & PagWid.Count & ") PDF pages attached.", True)
    End Sub

    ''' <summary>
    ''' The definition, under the key in the drawing's PDF dictionary, of a page (1 on) of a PDF file; the dictionary and
    ''' the definition are made (and the page loaded) where missing.
    ''' </summary>
    Friend Function PdfPageDef(ByVal ActTra As Transaction, ByVal DefKey As String, ByVal PdfNam As String, ByVal PagNum As Integer) As ObjectId
        Dim DicKey As String = UnderlayDefinition.GetDictionaryKey(GetType(PdfDefinition))
        Dim NodDic As DBDictionary = ActTra.GetObject(ActDbs().NamedObjectsDictionaryId, OpenMode.ForWrite)
        If Not NodDic.Contains(DicKey) Then
            Dim NewDic As New DBDictionary
            NodDic.SetAt(DicKey, NewDic)
            ActTra.AddNewlyCreatedDBObject(NewDic, True)
        End If
        Dim PdfDic As DBDictionary = ActTra.GetObject(NodDic.GetAt(DicKey), OpenMode.ForWrite)
        If PdfDic.Contains(DefKey) Then Return PdfDic.GetAt(DefKey)
        Dim NewDef As New PdfDefinition With {.SourceFileName = PdfNam, .ItemName = PagNum.ToString}
        Dim DefOid As ObjectId = PdfDic.SetAt(DefKey, NewDef)
        ActTra.AddNewlyCreatedDBObject(NewDef, True)
        NewDef.Load("")
        Return DefOid
    End Function

End Module
