Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Palette editing the extended data of one object: Select picks it and lists its items (application, group code,
''' value); the rows can be edited, added or deleted, and Apply writes them back per application (an application left
''' without rows loses its data).
''' </summary>
Public Class ObjDataEdit

    ''' <summary>
    ''' Handle value of the last picked object; zero means nothing has been picked yet, so Apply
    ''' does nothing until Select succeeds.
    ''' </summary>
    Private SelHnd As Long = 0
    ''' <summary>
    ''' Application names found on the object at the last Select or Apply; Apply compares them with
    ''' the grid to find applications whose rows were all deleted.
    ''' </summary>
    Private ReadOnly OldApp As New List(Of String)

    Private Sub DatSel_Click(sender As Object, e As EventArgs) Handles DatSel.Click
        Dim EntRes As PromptEntityResult = ActEdt.GetEntity(New PromptEntityOptions(vbCrLf & "DS> Select Object:"))
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        SelHnd = EntRes.ObjectId.Handle.Value
        DatGrd.Rows.Clear() : OldApp.Clear()
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim SelEnt As Entity = Trx.GetObject(EntRes.ObjectId, OpenMode.ForRead)
            DatTyp.Text = EntRes.ObjectId.ObjectClass.DxfName & " [" & EntRes.ObjectId.Handle.ToString & "]"
            Dim AppNam As String = ""
            If SelEnt.XData IsNot Nothing Then
                For Each XdaItm As TypedValue In SelEnt.XData.AsArray
                    ' Group code 1001 opens an application's section, so every following item is
                    ' listed under that name until the next 1001.
                    If XdaItm.TypeCode = 1001 Then
                        AppNam = CStr(XdaItm.Value) : OldApp.Add(AppNam)
                    Else
                        Dim XdaVal As Object = XdaItm.Value
                        ' Points are shown as "x,y,z" text, the same form XdaValue splits back
                        ' into a Point3d.
                        If TypeOf XdaVal Is Point3d Then XdaVal = CType(XdaVal, Point3d).X & "," & CType(XdaVal, Point3d).Y & "," & CType(XdaVal, Point3d).Z
                        DatGrd.Rows.Add(AppNam, XdaItm.TypeCode, CStr(XdaVal))
                    End If
                Next
            End If
            Trx.Commit()
        End Using
    End Sub

    Private Sub DatDel_Click(sender As Object, e As EventArgs) Handles DatDel.Click
        ' The selection is copied to a list before rows are removed, and the blank new-row
        ' placeholder is skipped because it cannot be removed.
        For Each DatRow As DataGridViewRow In DatGrd.SelectedRows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).ToList
            DatGrd.Rows.Remove(DatRow)
        Next
    End Sub

    Private Sub DatApp_Click(sender As Object, e As EventArgs) Handles DatApp.Click
        If SelHnd = 0 Then Exit Sub
        ' Ends any cell still being edited so its typed value is read below.
        DatGrd.EndEdit()
        ' Rows with an empty application cell are ignored entirely.
        Dim DatRow = DatGrd.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow AndAlso CStr(r.Cells(0).Value) <> "").ToList
        Using DocLck As DocumentLock = ActEdt.Document.LockDocument
            Try
                ' Each application is written in one call, with codes and values in grid order;
                ' rows (A,1000,"x") and (A,1070,"5") give codes {1000,1070} and values {"x",5}.
                For Each AppGrp In DatRow.GroupBy(Function(r) CStr(r.Cells(0).Value))
                    Dim XdaTyp = AppGrp.Select(Function(r) CShort(r.Cells(1).Value)).ToArray
                    ObjXdataAddX(SelHnd, AppGrp.Key, XdaTyp, AppGrp.Select(Function(r, i) XdaValue(XdaTyp(i), CStr(r.Cells(2).Value))).ToArray)
                Next
                For Each AppNam As String In OldApp.Where(Function(a) Not DatRow.Any(Function(r) CStr(r.Cells(0).Value) = a))
                    ObjXdataRemoveX(SelHnd, AppNam)
                Next
                ' The remembered names now match what was written, so a later Apply removes only
                ' newly emptied applications.
                OldApp.Clear() : OldApp.AddRange(DatRow.Select(Function(r) CStr(r.Cells(0).Value)).Distinct)
            Catch ex As Exception
                ' A parse failure stops the loop, but applications written before it keep their
                ' new data.
                MsgBox("Invalid Data: " & ex.Message, MsgBoxStyle.Exclamation, "ObjDatMgr")
            End Try
        End Using
    End Sub

    ' The value typed for a group code as the type the code holds.
    Private Function XdaValue(ByVal XdaTyp As Short, ByVal XdaStr As String) As Object
        Select Case XdaTyp
            Case 1010 To 1033
                ' A point typed with two numbers gets Z = 0, so "1,2" becomes (1,2,0); one number
                ' fails at XyzVal(1).
                Dim XyzVal = XdaStr.Split(","c).Select(Function(s) Double.Parse(s)).ToArray
                Return New Point3d(XyzVal(0), XyzVal(1), If(XyzVal.Length > 2, XyzVal(2), 0))
            Case 1040 To 1042 : Return Double.Parse(XdaStr)
            ' 1070 holds a 16-bit integer and 1071 a 32-bit one, so values out of range fail to
            ' parse.
            Case 1070 : Return Short.Parse(XdaStr)
            Case 1071 : Return Integer.Parse(XdaStr)
            Case Else : Return XdaStr
        End Select
    End Function

End Class
