Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Layer report: one line a layer (name, on, frozen, locked, colour index and the number of objects on it in model
''' space and the layouts), comma separated under a header line; Save writes it to the CSV file picked in the dialog.
''' </summary>
Public Class LayReport

    Private Sub LayReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt()) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        Dim RepLin As New List(Of String) From {"Layer,On,Frozen,Locked,Color,Objects"}
        Using Trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim ObjCnt As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For Each BtrId As ObjectId In CType(SupExtDatabase.ActDbs.BlockTableId.GetObject(OpenMode.ForRead), BlockTable)
                Dim BtrObj As BlockTableRecord = BtrId.GetObject(OpenMode.ForRead)
                If Not BtrObj.IsLayout Then Continue For
                For Each Oid As ObjectId In BtrObj
                    Dim LayNam As String = CType(Oid.GetObject(OpenMode.ForRead), Entity).Layer
                    ObjCnt(LayNam) = If(ObjCnt.ContainsKey(LayNam), ObjCnt(LayNam), 0) + 1
                Next
            Next
            For Each LayId As ObjectId In CType(SupExtDatabase.ActDbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)
                Dim LayRec As LayerTableRecord = LayId.GetObject(OpenMode.ForRead)
                RepLin.Add(String.Join(",", LayRec.Name, Not LayRec.IsOff, LayRec.IsFrozen, LayRec.IsLocked, LayRec.Color.ColorIndex,
                                       If(ObjCnt.ContainsKey(LayRec.Name), ObjCnt(LayRec.Name), 0)))
            Next
        End Using
        RepTxt.Lines = RepLin.ToArray
    End Sub

    Private Sub RepSav_Click(sender As Object, e As EventArgs) Handles RepSav.Click
        Using SavDia As New SaveFileDialog With {.Filter = "CSV Files (*.csv)|*.csv", .FileName = "LayerReport.csv",
                                                 .InitialDirectory = SupExtEditor.Prefix(SupExtEditor.ActEdt)}
            If SavDia.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            File.WriteAllLines(SavDia.FileName, RepTxt.Lines)
        End Using
        Close()
    End Sub

End Class
