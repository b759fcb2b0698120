Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Drawing files read without opening them in the editor: file, format, summary and preview.
''' </summary>
Public Module SupExtDrawing

    ''' <summary>Drawing formats: header code, release year, host release number and DwgVersion value (0 when it has none).</summary>
    Private ReadOnly DwgFmt As (Code As String, Year As String, Release As Integer, Version As Integer)() = {
        ("AC1012", "R13", 13, 0), ("AC1014", "R14", 14, 0), ("AC1015", "2000", 15, DwgVersion.AC1015), ("AC1018", "2004", 16, DwgVersion.AC1800),
        ("AC1021", "2007", 17, DwgVersion.AC1021), ("AC1024", "2010", 18, DwgVersion.AC1024), ("AC1027", "2013", 19, DwgVersion.AC1027),
        ("AC1032", "2018", 22, DwgVersion.AC1032)}

    Public Class DwgVersionInfo
        Public VerCod As String = ""
        Public VerStr As String = ""
    End Class

    Public Class DwgSummaryInfo
        Public Title, Subject, Author, Keywords, Comments, HyperlinkBase, LastSavedBy, RevisionNumber As String
        Public Created, Modified, TotalEditingTime As String
        Public Custom As String() = {}
    End Class

    Public Class DwgDataCls
        Public FilInf As FileInfo
        Public PrvBmp As Bitmap
        Public SumInf As New DwgSummaryInfo
        Public VerInf As New DwgVersionInfo
    End Class

    ''' <summary>
    ''' The format code in the file's header; a file the host wrote in its own format (no "AC" code)
    ''' has the host's current one.
    ''' </summary>
    Private Function DwgCode(ByVal DwgFil As String) As String
        Dim HdrByt(5) As Byte
        Using FilStm As New FileStream(DwgFil, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            If FilStm.Read(HdrByt, 0, 6) = 6 AndAlso HdrByt(0) = AscW("A"c) AndAlso HdrByt(1) = AscW("C"c) Then Return Text.Encoding.ASCII.GetString(HdrByt)
        End Using
        Return DwgFmt.First(Function(f) f.Version = DwgVersion.Current).Code
    End Function

    ''' <summary>Host release number of the drawing's format (e.g. 22 for AC1032), 0 for an unknown format.</summary>
    Public Function DwgVersInt(ByVal DwgFil As String) As Integer
        Dim DwgCod As String = DwgCode(DwgFil)
        Return DwgFmt.Where(Function(f) f.Code = DwgCod).Select(Function(f) f.Release).FirstOrDefault
    End Function

    ''' <summary>Host release number of the newest format this host writes.</summary>
    Public Function DwgVersMax() As Integer
        Return DwgFmt.First(Function(f) f.Version = DwgVersion.Current).Release
    End Function

    ''' <summary>Release years of the formats the host can save to, oldest first.</summary>
    Public Function SaveFormats(ByVal Edt As Autodesk.AutoCAD.EditorInput.Editor) As List(Of String)
        Dim VerLst As New List(Of Integer)(CType([Enum].GetValues(GetType(DwgVersion)), Integer()))
        Return DwgFmt.Where(Function(f) f.Version <> 0 AndAlso VerLst.Contains(f.Version)).Select(Function(f) f.Year).ToList
    End Function

    ''' <summary>The DwgVersion of a release year from SaveFormats (Current for any other text).</summary>
    Public Function SaveVersion(ByVal YerStr As String) As DwgVersion
        Return DwgFmt.Where(Function(f) f.Year = YerStr AndAlso f.Version <> 0).Select(Function(f) CType(f.Version, DwgVersion)).DefaultIfEmpty(DwgVersion.Current).First
    End Function

    ''' <summary>
    ''' File details, format, summary and (with GetBmp) preview of a drawing file. Created and
    ''' Modified are the file's times; a file the host cannot read gives an empty summary.
    ''' </summary>
    Public Function DwgAllData(ByVal DwgFil As String, ByVal GetBmp As Boolean) As DwgDataCls
        Dim DwgDat As New DwgDataCls With {.FilInf = New FileInfo(DwgFil)}
        Dim DwgCod As String = DwgCode(DwgFil)
        DwgDat.VerInf.VerCod = DwgCod
        DwgDat.VerInf.VerStr = DwgFmt.Where(Function(f) f.Code = DwgCod).Select(Function(f) f.Year & " (" & f.Code & ")").DefaultIfEmpty(DwgCod).First
        With DwgDat.SumInf
            .Created = DwgDat.FilInf.CreationTime.ToString : .Modified = DwgDat.FilInf.LastWriteTime.ToString : .TotalEditingTime = ""
        End With
        Try
            Using WrkDbs As Database = DwgSideDb.ReadDwg(DwgFil)
                Dim SumBld As New DatabaseSummaryInfoBuilder(WrkDbs.SummaryInfo)
                With DwgDat.SumInf
                    .Title = SumBld.Title : .Subject = SumBld.Subject : .Author = SumBld.Author : .Keywords = SumBld.Keywords
                    .Comments = SumBld.Comments : .HyperlinkBase = SumBld.HyperlinkBase : .LastSavedBy = SumBld.LastSavedBy : .RevisionNumber = SumBld.RevisionNumber
                    .Custom = SumBld.CustomPropertyTable.Cast(Of DictionaryEntry).Select(Function(e) e.Key.ToString & "=" & Convert.ToString(e.Value)).ToArray
                End With
                If GetBmp AndAlso WrkDbs.ThumbnailBitmap IsNot Nothing Then DwgDat.PrvBmp = New Bitmap(WrkDbs.ThumbnailBitmap)
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        Return DwgDat
    End Function

End Module
