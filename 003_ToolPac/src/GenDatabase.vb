Imports System.IO
Imports System.Text

''' <summary>
''' Reads the tables of database and spreadsheet files through the dsdbsjet helper program that
''' sits beside the plug-in (the OLE DB providers it needs are 32-bit Jet/ACE).
''' </summary>
Public Module GenDatabase

    ''' <summary>File dialog filter for the files the helper reads.</summary>
    Public Function DbExtFilter() As String
        Return "All Supported Formats|*.mdb;*.xls;*.xlsx;*.csv;*.asc;*.dbf|Access Database (*.mdb)|*.mdb|Excel Workbook (*.xls;*.xlsx)|*.xls;*.xlsx|" & _
            "Delimited Text (*.csv;*.asc)|*.csv;*.asc|dBase (*.dbf)|*.dbf"
    End Function

    ''' <summary>
    ''' A table's cells as text, row 0 the column names. An empty table gives no rows at all.
    ''' </summary>
    Public Function DbGetAllData(ByVal FilNam As String, ByVal TblNam As String) As String(,)
        Dim OutFil As String = Path.GetTempFileName
        RunHelper("/GetAllData", FilNam, TblNam, OutFil)
        Dim TxtLin() As String = If(File.Exists(OutFil), File.ReadAllLines(OutFil, Encoding.Default), New String() {})
        File.Delete(OutFil)
        ' The helper joins the fields of a line with the broken bar.
        Dim FldLst As List(Of String()) = TxtLin.Select(Function(LinStr) LinStr.Split("¦"c)).ToList
        Dim AllDat(FldLst.Count - 1, If(FldLst.Count = 0, -1, FldLst.Max(Function(FldArr) FldArr.Length) - 1)) As String
        For RowIdx As Integer = 0 To FldLst.Count - 1
            For ColIdx As Integer = 0 To FldLst(RowIdx).Length - 1
                AllDat(RowIdx, ColIdx) = FldLst(RowIdx)(ColIdx)
            Next
        Next
        Return AllDat
    End Function

    Public Function DbGetFieldList(ByVal FilNam As String, ByVal TblNam As String) As List(Of String)
        Return RunHelper("/GetFields", FilNam, TblNam)
    End Function

    ''' <summary>The table (or sheet) names of a file, sorted.</summary>
    Public Function DbGetTableList(ByVal FilNam As String) As List(Of String)
        Dim TblLst As List(Of String) = RunHelper("/GetTables", FilNam)
        TblLst.Sort()
        Return TblLst
    End Function

    ''' <summary>Writes a table to a file (which it replaces), handed to the helper as an XML schema and data pair.</summary>
    Public Sub DbPutDataTable(ByVal DatTbl As DataTable, ByVal FilNam As String, ByVal TblNam As String)
        Dim SchFil As String = Path.GetTempFileName, DatFil As String = Path.GetTempFileName
        DatTbl.WriteXmlSchema(SchFil)
        DatTbl.WriteXml(DatFil)
        RunHelper("/PutDataTable", SchFil, DatFil, FilNam, TblNam)
        File.Delete(SchFil) : File.Delete(DatFil)
    End Sub

    ''' <summary>Runs the helper with quoted arguments and returns the lines it printed.</summary>
    Private Function RunHelper(ByVal ParamArray ArgLst() As String) As List(Of String)
        Dim HlpExe As String = Path.Combine(Path.GetDirectoryName(GetType(GenDatabase).Assembly.Location), "dsdbsjet.exe")
        Dim ProInf As New ProcessStartInfo(HlpExe, String.Join(" ", ArgLst.Select(Function(ArgStr) """" & ArgStr & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True}
        Using HlpPro As Process = Process.Start(ProInf)
            Dim OutTxt As String = HlpPro.StandardOutput.ReadToEnd
            HlpPro.WaitForExit()
            Return OutTxt.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList
        End Using
    End Function

End Module
