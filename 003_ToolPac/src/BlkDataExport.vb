Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Writes the attributes of the selected inserts (AppOidLst) to a table of a data file, which it replaces: a row
''' for each insert, its handle and block name first, then a column for each tag found ("" where an insert
''' lacks the tag: the helper takes no empty cells).
''' </summary>
Public Class BlkDataExport
    Private ObjKey As String = "BlkDatExp"

    Public Sub New()
        InitializeComponent()
        FilNam.Text = GenRegistry.RegGetValue("ToolPac", ObjKey, "FilNam", "")
    End Sub

    Private Sub FilBrw_Click(sender As Object, e As EventArgs) Handles FilBrw.Click
        Using FilDlg As New SaveFileDialog With {.Filter = GenDatabase.DbExtFilter, .Title = "Select Data File"}
            If FilDlg.ShowDialog = DialogResult.OK Then FilNam.Text = FilDlg.FileName
        End Using
    End Sub

    ''' <summary>A delimited text or dBase file is itself the table, so the table takes the file's name.</summary>
    Private Sub FilNam_TextChanged(sender As Object, e As EventArgs) Handles FilNam.TextChanged
        Select Case Path.GetExtension(FilNam.Text).ToLower
            Case ".csv", ".asc" : TblNam.Text = Path.GetFileName(FilNam.Text)
            Case ".dbf" : TblNam.Text = Path.GetFileNameWithoutExtension(FilNam.Text)
        End Select
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not GenStrings.IsValid(FilNam.Text) OrElse Not GenStrings.IsValid(TblNam.Text) Then Exit Sub
        Dim DatTbl As New DataTable("Data")
        DatTbl.Columns.Add("HANDLE")
        DatTbl.Columns.Add("BLOCK")
        Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each InsOid As ObjectId In AppOidLst
                Dim BlkRef As BlockReference = CType(Trx.GetObject(InsOid, OpenMode.ForRead), BlockReference)
                Dim DatRow As DataRow = DatTbl.Rows.Add(BlkRef.Handle.ToString, BlkRef.Name)
                For Each AttPai In BlkCmdUtils.AttributeDic(BlkRef, OpenMode.ForRead)
                    If Not DatTbl.Columns.Contains(AttPai.Key) Then DatTbl.Columns.Add(New DataColumn(AttPai.Key) With {.DefaultValue = ""})
                    DatRow(AttPai.Key) = AttPai.Value.TextString
                Next
            Next
        End Using
        GenDatabase.DbPutDataTable(DatTbl, FilNam.Text, TblNam.Text)
        GenRegistry.RegPutValue("ToolPac", ObjKey, "FilNam", FilNam.Text)
        DialogResult = DialogResult.OK
    End Sub

End Class
