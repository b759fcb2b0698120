Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Inserts each listed drawing into the current space as a block named for the file, in a row along X from the base
''' point at the spacing given; Explode leaves the drawings' objects in place of the blocks.
''' </summary>
Public Class DwgInsMulti
    ''' <summary>
    ''' Registry key under "ToolPac" that holds the form's three fields and its Explode choice
    ''' between runs.
    ''' </summary>
    Private ObjKey As String = "DwgInsMul"

    ''' <summary>
    ''' Each field gets its stored value, or "0" the first time; the text is not checked here,
    ''' because Accept parses it.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        InsX.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "InsX", "0")
        InsY.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "InsY", "0")
        InsGap.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "InsGap", "0")
        InsExp.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "InsExp", False)
    End Sub

    ''' <summary>
    ''' The texts are stored exactly as typed, including ones that would fail to parse.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", ObjKey, "InsX", InsX.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "InsY", InsY.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "InsGap", InsGap.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "InsExp", InsExp.Checked)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If DwgLst.PrcLst.Rows.Count = 0 Then MsgBox("Nothing to Do!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        ' The three boxes are parsed in order into InsVal: 0 is X, 1 is Y and 2 is the spacing.
        ' The first box that fails ends the run before any drawing is read.
        Dim InsBox As TextBox() = {InsX, InsY, InsGap}, InsVal(2) As Double
        For BoxIdx As Integer = 0 To 2
            If Not Double.TryParse(InsBox(BoxIdx).Text, InsVal(BoxIdx)) Then MsgBox("Invalid Number: " & InsBox(BoxIdx).Text, MsgBoxStyle.Exclamation, Text) : Exit Sub
        Next
        Dim CurDat As Database = SupExtDatabase.ActDbs
        ' Only the drawings inserted take a place in the row, so a skipped one leaves no gap.
        Dim InsIdx As Integer = 0
        For Each WrkRow As DataGridViewRow In DwgLst.PrcLst.Rows
            Dim DwgFil As String = CStr(WrkRow.Cells(0).Value)
            Dim BlkNam As String = Path.GetFileNameWithoutExtension(DwgFil)
            ' An empty reason means the drawing may be read. Any other text is shown in the row as
            ' the reason for skipping it.
            Dim MsgTxt As String = DwgSideDb.DwgSkip(DwgFil, False)
            ' The block takes the file's name without its extension, so that name must be valid
            ' for a block. It is only checked when the file passed DwgSkip.
            If MsgTxt = "" AndAlso Not SupExtEditor.ValidName(SupExtEditor.ActEdt, BlkNam) Then MsgTxt = "Skipped, Invalid Block Name!"
            If MsgTxt = "" Then
                Using DwgDat As Database = DwgSideDb.ReadDwg(DwgFil)
                    ' A block of the same name is redefined from the drawing.
                    Dim BlkOid As ObjectId = CurDat.Insert(BlkNam, DwgDat, True)
                    Using Trn As Transaction = CurDat.TransactionManager.StartTransaction
                        Dim SpcRec As BlockTableRecord = CType(Trn.GetObject(CurDat.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                        ' With X 10, Y 5 and spacing 20, the third drawing inserted (InsIdx 2)
                        ' lands at (50, 5, 0). Z is always 0.
                        Dim BlkRef As New BlockReference(New Point3d(InsVal(0) + InsIdx * InsVal(2), InsVal(1), 0), BlkOid)
                        SpcRec.AppendEntity(BlkRef)
                        Trn.AddNewlyCreatedDBObject(BlkRef, True)
                        If InsExp.Checked Then
                            Using ExpCol As New DBObjectCollection
                                ' Explode fills ExpCol with new entities that are not yet in the
                                ' database. Each one is appended to the space and added to the
                                ' transaction, and then the reference is erased, so only the
                                ' copies stay. The block definition remains in the block table.
                                BlkRef.Explode(ExpCol)
                                For Each ExpEnt As Entity In ExpCol
                                    SpcRec.AppendEntity(ExpEnt)
                                    Trn.AddNewlyCreatedDBObject(ExpEnt, True)
                                Next
                            End Using
                            BlkRef.Erase()
                        End If
                        Trn.Commit()
                    End Using
                End Using
                InsIdx += 1
                MsgTxt = If(InsExp.Checked, "Inserted, Exploded", "Inserted as Block " & BlkNam)
            End If
            ' Column 3 of each row shows its result or its reason for skipping.
            WrkRow.Cells(3).Value = MsgTxt
        Next
    End Sub

End Class
