Imports System.IO
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Layer library: Export writes the drawing's layers (name, colour index, plot) to a library file; Open lists the
''' layers of a library file; Import adds the checked ones the drawing lacks. One layer a line: name,colour,plot.
''' </summary>
Public Class LayLibrarian
    ''' <summary>
    ''' Dialog filter shared by Open and Export: library files first, then any file.
    ''' </summary>
    Private Const LibFil As String = "Layer Library (*.lay)|*.lay|All Files (*.*)|*.*"

    Private Sub LayLibrarian_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt()) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
    End Sub

    Private Sub LibOpn_Click(sender As Object, e As EventArgs) Handles LibOpn.Click
        Using OpnDia As New OpenFileDialog With {.Filter = LibFil}
            If OpnDia.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            LibLst.Items.Clear()
            ' Only lines that split into exactly three comma fields are listed, so blank lines and
            ' names containing a comma drop out. Each line is added already checked, ready for
            ' Import.
            For Each LibLin As String In File.ReadAllLines(OpnDia.FileName).Where(Function(WrkLin) WrkLin.Split(","c).Length = 3)
                LibLst.Items.Add(LibLin, True)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes one line per layer in table order: name, ACI colour index, and the plot flag as
    ''' "True" or "False". These are the three fields Open expects; an existing file of that name is
    ''' replaced.
    ''' </summary>
    Private Sub LibExp_Click(sender As Object, e As EventArgs) Handles LibExp.Click
        Using SavDia As New SaveFileDialog With {.Filter = LibFil, .FileName = "Layers.lay"}
            If SavDia.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim LibLin As New List(Of String)
            Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                For Each LayId As ObjectId In CType(SupExtDatabase.ActDbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)
                    Dim LayRec As LayerTableRecord = LayId.GetObject(OpenMode.ForRead)
                    LibLin.Add(String.Join(",", LayRec.Name, LayRec.Color.ColorIndex, LayRec.IsPlottable))
                Next
            End Using
            File.WriteAllLines(SavDia.FileName, LibLin)
        End Using
    End Sub

    ''' <summary>
    ''' Adds a layer for each checked line whose name the table lacks and the editor accepts. Layers
    ''' already present are left untouched, not updated from the file.
    ''' </summary>
    Private Sub LibImp_Click(sender As Object, e As EventArgs) Handles LibImp.Click
        Dim AddCnt As Integer = 0
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Opened for write because Add changes the table.
            Dim LayTbl As LayerTable = SupExtDatabase.ActDbs.LayerTableId.GetObject(OpenMode.ForWrite)
            For Each LibLin As String In LibLst.CheckedItems
                Dim LibFld As String() = LibLin.Split(","c)
                If LayTbl.Has(LibFld(0)) OrElse Not SupExtEditor.ValidName(SupExtEditor.ActEdt, LibFld(0)) Then Continue For
                ' The colour field must convert to Short and the plot field to Boolean, as
                ' Export's lines do. For example, "Walls,1,True" gives a plotting layer in ACI
                ' colour 1.
                Dim LayRec As New LayerTableRecord With {.Name = LibFld(0), .IsPlottable = CBool(LibFld(2)),
                                                         .Color = Color.FromColorIndex(ColorMethod.ByAci, CShort(LibFld(1)))}
                LayTbl.Add(LayRec)
                ' The new record is added to the table first, then registered with the transaction
                ' so the commit keeps it.
                Trn.AddNewlyCreatedDBObject(LayRec, True)
                AddCnt += 1
            Next
            Trn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Total of [" & AddCnt & "] Layers Imported", True)
        ' The form closes after import even when no layer was added.
        Close()
    End Sub

End Class
