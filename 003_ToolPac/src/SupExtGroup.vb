Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Module SupExtGroup

    ''' <summary>Adds the entities to the group.</summary>
    <Extension()> Public Sub AddObjectIds(ByVal GrpObj As Group, ByVal OidLst As List(Of ObjectId))
        GrpObj.Append(New ObjectIdCollection(OidLst.ToArray))
    End Sub

    ''' <summary>A new selectable anonymous group in the active drawing, within the caller's transaction.</summary>
    Public Function GroupAddAnon(ByVal GrpDsc As String) As Group
        Dim Dbs As Database = SupExtDatabase.ActDbs
        Dim GrpDic As DBDictionary = CType(Dbs.GroupDictionaryId.GetObject(OpenMode.ForWrite), DBDictionary)
        Dim NewGrp As New Group(GrpDsc, True)
        ' The key "*" makes the group anonymous; the drawing names it.
        GrpDic.SetAt("*", NewGrp)
        Dim TopTrx As Transaction = Dbs.TransactionManager.TopTransaction
        If TopTrx IsNot Nothing Then TopTrx.AddNewlyCreatedDBObject(NewGrp, True)
        Return NewGrp
    End Function

End Module
