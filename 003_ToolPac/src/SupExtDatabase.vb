Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface

''' <summary>
''' Drawing database helpers. Objects are opened through ObjectId.GetObject, so they join the
''' transaction the caller has started.
''' </summary>
Public Module SupExtDatabase

    ' Insertion unit codes (INSUNITS) with their names and their length in millimeters (0 = unitless).
    Private ReadOnly UnitNames As String() = {"Unitless", "Inches", "Feet", "Miles", "Millimeters", "Centimeters", "Meters", "Kilometers",
        "Microinches", "Mils", "Yards", "Angstroms", "Nanometers", "Microns", "Decimeters", "Dekameters", "Hectometers", "Gigameters",
        "Astronomical Units", "Light Years", "Parsecs", "US Survey Feet", "US Survey Inches", "US Survey Yards", "US Survey Miles"}
    Private ReadOnly UnitLength As Double() = {0, 25.4, 304.8, 1609344, 1, 10, 1000, 1000000.0, 0.0000254, 0.0254, 914.4, 0.0000001,
        0.000001, 0.001, 100, 10000, 100000, 1000000000000.0, 149597870700000.0, 9.4607304725808E+18, 3.0856775814913674E+19,
        1200000 / 3937, 100000 / 3937, 3600000 / 3937, 6336000000.0 / 3937}

    ''' <summary>The database of the active document.</summary>
    Public Function ActDbs() As Database
        Return Application.DocumentManager.MdiActiveDocument.Database
    End Function

    ''' <summary>Names of the block definitions, sorted; layouts always left out, anonymous and xref blocks on request.</summary>
    Public Function BlockList(ByVal Dbs As Database, ByVal IncAnn As Boolean, ByVal IncXrf As Boolean) As List(Of String)
        Dim NamLst As New List(Of String)
        For Each BlkOid As ObjectId In CType(Dbs.BlockTableId.GetObject(OpenMode.ForRead), BlockTable)
            Dim BlkRec As BlockTableRecord = CType(BlkOid.GetObject(OpenMode.ForRead), BlockTableRecord)
            If BlkRec.IsLayout OrElse (BlkRec.IsAnonymous AndAlso Not IncAnn) Then Continue For
            If (BlkRec.IsFromExternalReference OrElse BlkRec.IsDependent) AndAlso Not IncXrf Then Continue For
            NamLst.Add(BlkRec.Name)
        Next
        NamLst.Sort(StringComparer.OrdinalIgnoreCase)
        Return NamLst
    End Function

    ''' <summary>The block definition of that name opened in the given mode, or Nothing when there is none.</summary>
    Public Function BlockRecByName(ByVal Dbs As Database, ByVal BlkNam As String, ByVal OpnMod As OpenMode) As BlockTableRecord
        Dim BlkTbl As BlockTable = CType(Dbs.BlockTableId.GetObject(OpenMode.ForRead), BlockTable)
        If Not BlkTbl.Has(BlkNam) Then Return Nothing
        Return CType(BlkTbl(BlkNam).GetObject(OpnMod), BlockTableRecord)
    End Function

    ''' <summary>Number of text objects in model and paper space with no visible text (TxtTyp 0 text, 1 mtext, 2 both).</summary>
    <Extension()> Public Function CountEmptyObjects(ByVal Dbs As Database, ByVal TxtTyp As Integer) As Integer
        Return EmptyObjectIds(Dbs, TxtTyp).Count
    End Function

    ''' <summary>Erases the text objects CountEmptyObjects counts.</summary>
    <Extension()> Public Sub EraseEmptyObjects(ByVal Dbs As Database, ByVal TxtTyp As Integer)
        ObjectErase(Dbs, EmptyObjectIds(Dbs, TxtTyp))
    End Sub

    Private Function EmptyObjectIds(ByVal Dbs As Database, ByVal TxtTyp As Integer) As List(Of ObjectId)
        Dim OidLst As New List(Of ObjectId)
        For Each EntOid As ObjectId In LayoutEntityIds(Dbs)
            Dim WrkEnt As Object = EntOid.GetObject(OpenMode.ForRead)
            Dim TxtStr As String = Nothing
            If TxtTyp <> 1 AndAlso TypeOf WrkEnt Is DBText AndAlso Not TypeOf WrkEnt Is AttributeDefinition Then TxtStr = CType(WrkEnt, DBText).TextString
            If TxtTyp <> 0 AndAlso TypeOf WrkEnt Is MText Then TxtStr = CType(WrkEnt, MText).Text
            If TxtStr IsNot Nothing AndAlso TxtStr.Trim.Length = 0 Then OidLst.Add(EntOid)
        Next
        Return OidLst
    End Function

    ''' <summary>
    ''' The raster definition for an image file, added to the image dictionary and loaded when the
    ''' key (the upper-cased file name without extension when DefNam is empty) is new there.
    ''' </summary>
    Public Function ImageLoad(ByVal Dbs As Database, ByVal FilNam As String, ByVal DefNam As String) As RasterImageDef
        Dim DicOid As ObjectId = RasterImageDef.GetImageDictionary(Dbs)
        If DicOid.IsNull Then DicOid = RasterImageDef.CreateImageDictionary(Dbs)
        Dim ImgDic As DBDictionary = CType(DicOid.GetObject(OpenMode.ForWrite), DBDictionary)
        Dim DefKey As String = If(String.IsNullOrEmpty(DefNam), UCase(IO.Path.GetFileNameWithoutExtension(FilNam)), DefNam)
        If ImgDic.Contains(DefKey) Then Return CType(ImgDic.GetAt(DefKey).GetObject(OpenMode.ForWrite), RasterImageDef)
        Dim ImgDef As New RasterImageDef
        ImgDef.SourceFileName = FilNam
        ImgDef.Load()
        ImgDic.SetAt(DefKey, ImgDef)
        Dim TopTrx As Transaction = Dbs.TransactionManager.TopTransaction
        If TopTrx IsNot Nothing Then TopTrx.AddNewlyCreatedDBObject(ImgDef, True)
        Return ImgDef
    End Function

    ''' <summary>Handle value of the newest entity in model or paper space (0 when there is none).</summary>
    <Extension()> Public Function LastHandleX(ByVal Dbs As Database) As Long
        Return LastObjectId(Dbs).Handle.Value
    End Function

    ''' <summary>Id of the newest entity in model or paper space (Null when there is none).</summary>
    Public Function LastObjectId(ByVal Dbs As Database) As ObjectId
        Dim OidLst As List(Of ObjectId) = LayoutEntityIds(Dbs)
        Return If(OidLst.Count = 0, ObjectId.Null, OidLst(OidLst.Count - 1))
    End Function

    ''' <summary>Entities in model or paper space newer than BegOid, oldest first, only of type ObjTyp unless it is Nothing.</summary>
    Public Function NewObjectIds(ByVal Dbs As Database, ByVal BegOid As ObjectId, ByVal ObjTyp As Type) As List(Of ObjectId)
        Dim BegHnd As Long = If(BegOid.IsNull, 0, BegOid.Handle.Value)
        Return LayoutEntityIds(Dbs).Where(Function(o) o.Handle.Value > BegHnd AndAlso
            (ObjTyp Is Nothing OrElse ObjTyp.IsInstanceOfType(o.GetObject(OpenMode.ForRead)))).ToList()
    End Function

    ' The entities of every layout block (model and paper spaces), ordered by handle.
    Private Function LayoutEntityIds(ByVal Dbs As Database) As List(Of ObjectId)
        Dim OidLst As New List(Of ObjectId)
        For Each BlkOid As ObjectId In CType(Dbs.BlockTableId.GetObject(OpenMode.ForRead), BlockTable)
            Dim BlkRec As BlockTableRecord = CType(BlkOid.GetObject(OpenMode.ForRead), BlockTableRecord)
            If BlkRec.IsLayout Then OidLst.AddRange(BlkRec.Cast(Of ObjectId))
        Next
        Return OidLst.OrderBy(Function(o) o.Handle.Value).ToList()
    End Function

    ''' <summary>Id of the named layer, created with the colour index (1 to 255, else 7) when missing.</summary>
    Public Function LayerAdd(ByVal Dbs As Database, ByVal LayNam As String, ByVal ColIdx As Integer) As ObjectId
        Return LayerGet(Dbs, Dbs.TransactionManager.TopTransaction, LayNam, ColIdx)
    End Function

    ''' <summary>Id of the named layer, created in the given transaction when missing.</summary>
    Public Function LayerCheckOidX(ByVal Dbs As Database, ByVal Trx As Transaction, ByVal LayNam As String) As ObjectId
        Return LayerGet(Dbs, Trx, LayNam, 7)
    End Function

    Private Function LayerGet(ByVal Dbs As Database, ByVal Trx As Transaction, ByVal LayNam As String, ByVal ColIdx As Integer) As ObjectId
        Dim LayTbl As LayerTable = CType(Dbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)
        If LayTbl.Has(LayNam) Then Return LayTbl(LayNam)
        If ColIdx < 1 OrElse ColIdx > 255 Then ColIdx = 7
        Dim LayRec As New LayerTableRecord With {.Name = LayNam}
        LayRec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, CShort(ColIdx))
        LayTbl.UpgradeOpen()
        Dim LayOid As ObjectId = LayTbl.Add(LayRec)
        If Trx IsNot Nothing Then Trx.AddNewlyCreatedDBObject(LayRec, True)
        Return LayOid
    End Function

    ''' <summary>Layer names, sorted; layers from external references only when IncXrf is True.</summary>
    Public Function LayerList(ByVal Dbs As Database, ByVal IncXrf As Boolean) As List(Of String)
        Dim NamLst As New List(Of String)
        For Each LayOid As ObjectId In CType(Dbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)
            Dim LayRec As LayerTableRecord = CType(LayOid.GetObject(OpenMode.ForRead), LayerTableRecord)
            If IncXrf OrElse Not LayRec.IsDependent Then NamLst.Add(LayRec.Name)
        Next
        NamLst.Sort(StringComparer.OrdinalIgnoreCase)
        Return NamLst
    End Function

    ''' <summary>Model space opened in the given mode.</summary>
    Public Function ModelSpace(ByVal Dbs As Database, ByVal OpnMod As OpenMode) As BlockTableRecord
        Return CType(SymbolUtilityServices.GetBlockModelSpaceId(Dbs).GetObject(OpnMod), BlockTableRecord)
    End Function

    ''' <summary>Erases the objects (those already erased are skipped) in a transaction of its own, nested in the caller's.</summary>
    Public Sub ObjectErase(ByVal Dbs As Database, ByVal OidCol As IEnumerable(Of ObjectId))
        Using Trx As Transaction = Dbs.TransactionManager.StartTransaction
            For Each WrkOid As ObjectId In OidCol
                If Not WrkOid.IsErased Then Trx.GetObject(WrkOid, OpenMode.ForWrite).Erase()
            Next
            Trx.Commit()
        End Using
    End Sub

    Public Sub ObjectErase(ByVal Dbs As Database, ByVal WrkOid As ObjectId)
        ObjectErase(Dbs, New ObjectId() {WrkOid})
    End Sub

    ''' <summary>Id of the text style of that name, made with the TrueType font when missing.</summary>
    Public Function StyleAdd(ByVal Dbs As Database, ByVal StyNam As String, ByVal FntNam As String, ByVal IsBold As Boolean, ByVal IsItal As Boolean) As ObjectId
        Dim StyTbl As TextStyleTable = CType(Dbs.TextStyleTableId.GetObject(OpenMode.ForRead), TextStyleTable)
        If StyTbl.Has(StyNam) Then Return StyTbl(StyNam)
        Dim StyRec As New TextStyleTableRecord With {.Name = StyNam, .FileName = ""}
        StyRec.Font = New FontDescriptor(FntNam, IsBold, IsItal, 0, 0)
        StyTbl.UpgradeOpen()
        Dim StyOid As ObjectId = StyTbl.Add(StyRec)
        Dim TopTrx As Transaction = Dbs.TransactionManager.TopTransaction
        If TopTrx IsNot Nothing Then TopTrx.AddNewlyCreatedDBObject(StyRec, True)
        Return StyOid
    End Function

    ''' <summary>Text styles by upper-cased name (looked up ignoring case); styles from external references only when IncXrf is True.</summary>
    Public Function StyleDictionary(ByVal Dbs As Database, ByVal IncXrf As Boolean) As Dictionary(Of String, ObjectId)
        Dim StyDic As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)
        For Each StyOid As ObjectId In CType(Dbs.TextStyleTableId.GetObject(OpenMode.ForRead), TextStyleTable)
            Dim StyRec As TextStyleTableRecord = CType(StyOid.GetObject(OpenMode.ForRead), TextStyleTableRecord)
            If IncXrf OrElse Not StyRec.IsDependent Then StyDic(StyRec.Name.ToUpper) = StyOid
        Next
        Return StyDic
    End Function

    ''' <summary>The insertion unit codes, 0 (unitless) to 24.</summary>
    Public Function UnitList() As List(Of Integer)
        Return Enumerable.Range(0, UnitNames.Length).ToList()
    End Function

    Public Function UnitName(ByVal UntCod As Integer) As String
        Return If(UntCod >= 0 AndAlso UntCod < UnitNames.Length, UnitNames(UntCod), "")
    End Function

    ''' <summary>Factor turning lengths in SrcUnt into TrgUnt, e.g. 1 (inches) to 4 (millimeters) gives 25.4; 1 when either is unitless or unknown.</summary>
    Public Function UnitScale(ByVal SrcUnt As Integer, ByVal TrgUnt As Integer) As Double
        If SrcUnt <= 0 OrElse TrgUnt <= 0 OrElse SrcUnt >= UnitLength.Length OrElse TrgUnt >= UnitLength.Length Then Return 1
        Return UnitLength(SrcUnt) / UnitLength(TrgUnt)
    End Function

End Module
