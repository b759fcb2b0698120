Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Drawing files read, copied from and written beside the open documents, shared by the batch, compare and
''' import dialogs.
''' </summary>
Public Module DwgSideDb

    ''' <summary>Why a listed drawing is skipped ("" when it can be read, or written when Wrt is set).</summary>
    Public Function DwgSkip(ByVal DwgFil As String, ByVal Wrt As Boolean) As String
        If Not File.Exists(DwgFil) Then Return "Skipped, Drawing File Missing!"
        If Wrt AndAlso File.Exists(Path.ChangeExtension(DwgFil, "dwl")) Then Return "Skipped, Drawing Lock Found!"
        If Wrt AndAlso (File.GetAttributes(DwgFil) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then Return "Skipped, Drawing is Read Only!"
        Return ""
    End Function

    ''' <summary>The drawing file read into a database of its own; the caller disposes it.</summary>
    Public Function ReadDwg(ByVal DwgFil As String) As Database
        Dim DwgDat As New Database(False, True)
        DwgDat.ReadDwgFile(DwgFil, FileShare.ReadWrite, False, Nothing)
        Return DwgDat
    End Function

    ''' <summary>The model space entities of the drawing that pass the test.</summary>
    Public Function ModelIds(ByVal DwgDat As Database, ByVal EntChk As Func(Of Entity, Boolean)) As ObjectIdCollection
        Dim IdsCol As New ObjectIdCollection
        Using Trn As Transaction = DwgDat.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In CType(Trn.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(DwgDat), OpenMode.ForRead), BlockTableRecord)
                If EntChk(CType(Trn.GetObject(EntOid, OpenMode.ForRead), Entity)) Then IdsCol.Add(EntOid)
            Next
        End Using
        Return IdsCol
    End Function

    ''' <summary>Copies entities of another drawing into the model space of the target, with what they use; gives the count.</summary>
    Public Function CopyEnts(ByVal IdsCol As ObjectIdCollection, ByVal TgtDat As Database) As Integer
        If IdsCol.Count > 0 Then
            Using IdMap As New IdMapping
                TgtDat.WblockCloneObjects(IdsCol, SymbolUtilityServices.GetBlockModelSpaceId(TgtDat), IdMap, DuplicateRecordCloning.Ignore, False)
            End Using
        End If
        Return IdsCol.Count
    End Function

    ''' <summary>The names of a symbol table's records, in table order.</summary>
    Public Function TableNames(ByVal DwgDat As Database, ByVal TblOid As ObjectId) As List(Of String)
        Using Trn As Transaction = DwgDat.TransactionManager.StartTransaction
            Return CType(Trn.GetObject(TblOid, OpenMode.ForRead), SymbolTable).Cast(Of ObjectId).Select(Function(RecOid) CType(Trn.GetObject(RecOid, OpenMode.ForRead), SymbolTableRecord).Name).ToList
        End Using
    End Function

    ''' <summary>Browses for one drawing file into the box.</summary>
    Public Sub BrowseDwg(ByVal FilBox As TextBox)
        Using FilDlg As New OpenFileDialog With {.Filter = "Drawing Files (*.dwg)|*.dwg", .Title = "Select Drawing"}
            If FilDlg.ShowDialog = DialogResult.OK Then FilBox.Text = FilDlg.FileName
        End Using
    End Sub

End Module
