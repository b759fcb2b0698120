Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>Object id helpers.</summary>
Public Module SupExtObjectId

    ''' <summary>The id as text: its integer value, the form field codes use (%&lt;\_ObjId n&gt;%).</summary>
    <Extension()> Public Function AsString(ByVal ObjOid As ObjectId) As String
        ' ObjectId.ToString gives that value in parentheses.
        Return ObjOid.ToString().Trim("("c, ")"c)
    End Function

    ''' <summary>Adds the id to the list unless it is already there.</summary>
    Public Sub CheckAdd(ByVal OidLst As List(Of ObjectId), ByVal ObjOid As ObjectId)
        If Not OidLst.Contains(ObjOid) Then OidLst.Add(ObjOid)
    End Sub

    Public Function ToArray(ByVal ObjOid As ObjectId) As ObjectId()
        Return {ObjOid}
    End Function

    Public Function ToCollection(ByVal OidLst As List(Of ObjectId)) As ObjectIdCollection
        Return New ObjectIdCollection(OidLst.ToArray())
    End Function

    Public Function ToList(ByVal ObjOid As ObjectId) As List(Of ObjectId)
        Return New List(Of ObjectId) From {ObjOid}
    End Function

    ''' <summary>Whether the object has a Thickness property; it is opened in a transaction of its own.</summary>
    Public Function HasThickness(ByVal ObjOid As ObjectId) As Boolean
        Using WrkTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Return ObjOid.GetObject(OpenMode.ForRead).GetType.GetProperty("Thickness") IsNot Nothing
        End Using
    End Function

End Module
