Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Imports named records of one symbol table (UCSs, views) from another drawing: the ticked names are copied into
''' the current drawing, where a name already used is kept unless Replace Existing is ticked. DwgImpUCS and
''' DwgImpView are this dialog for their table.
''' </summary>
Public Class DwgImpSym
    ''' <summary>
    ''' SymTyp names both the settings key ("DwgImp" &amp; SymTyp) and the title, and TblSel picks
    ''' the table id from a database; it is applied to the source and the current drawing alike.
    ''' </summary>
    Private ReadOnly SymTyp As String
    Private ReadOnly TblSel As Func(Of Database, ObjectId)

    ''' <summary>
    ''' Being Protected, this constructor is reached only through subclasses; a TypNam of "View"
    ''' gives the title "ToolPac Import Views" and the key "DwgImpView".
    ''' </summary>
    Protected Sub New(ByVal TypNam As String, ByVal TblFun As Func(Of Database, ObjectId))
        InitializeComponent()
        SymTyp = TypNam
        TblSel = TblFun
        Text = "ToolPac Import " & TypNam & "s"
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        SrcFil.Text = GenRegistry.RegGetValue("ToolPac", "DwgImp" & SymTyp, "SrcFil", "")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("ToolPac", "DwgImp" & SymTyp, "SrcFil", SrcFil.Text)
    End Sub

    Private Sub SrcBrw_Click(sender As Object, e As EventArgs) Handles SrcBrw.Click
        DwgSideDb.BrowseDwg(SrcFil)
    End Sub

    ''' <summary>
    ''' Each change of the path reopens the source and lists all of its names ticked, while a path
    ''' that does not exist leaves the list empty.
    ''' </summary>
    Private Sub SrcFil_TextChanged(sender As Object, e As EventArgs) Handles SrcFil.TextChanged
        SymLst.Items.Clear()
        ResMsg.Text = ""
        If Not File.Exists(SrcFil.Text) Then Exit Sub
        Using SrcDat As Database = DwgSideDb.ReadDwg(SrcFil.Text)
            For Each SymNam As String In DwgSideDb.TableNames(SrcDat, TblSel(SrcDat))
                SymLst.Items.Add(SymNam, True)
            Next
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If SymLst.CheckedItems.Count = 0 Then MsgBox("Nothing to Import!", MsgBoxStyle.Exclamation, Text) : Exit Sub
        Dim CurDat As Database = SupExtDatabase.ActDbs
        ' The current names are read before cloning, because they decide which ticked names are
        ' skipped.
        Dim CurNam As List(Of String) = DwgSideDb.TableNames(CurDat, TblSel(CurDat))
        Dim ImpCnt As Integer = 0, SkpCnt As Integer = 0
        Using SrcDat As Database = DwgSideDb.ReadDwg(SrcFil.Text)
            Dim RecIds As New ObjectIdCollection
            Using Trn As Transaction = SrcDat.TransactionManager.StartTransaction
                Dim SymTbl As SymbolTable = CType(Trn.GetObject(TblSel(SrcDat), OpenMode.ForRead), SymbolTable)
                For Each SymNam As String In SymLst.CheckedItems
                    ' With Replace Existing unticked, a name the current drawing already has is
                    ' counted as skipped and never cloned: ticking "Front" and "Top" when "Front"
                    ' exists gives 1 imported and 1 skipped.
                    If CurNam.Contains(SymNam, StringComparer.OrdinalIgnoreCase) AndAlso Not RepDup.Checked Then SkpCnt += 1 Else RecIds.Add(SymTbl(SymNam)) : ImpCnt += 1
                Next
            End Using
            Using IdMap As New IdMapping
                ' WblockCloneObjects copies the chosen records across databases into the current
                ' table; with Replace, a record of the same name is overwritten.
                CurDat.WblockCloneObjects(RecIds, TblSel(CurDat), IdMap, If(RepDup.Checked, DuplicateRecordCloning.Replace, DuplicateRecordCloning.Ignore), False)
            End Using
        End Using
        ' The counts come from the filtering step above, not from the result of the clone.
        ResMsg.Text = ImpCnt & " Imported, " & SkpCnt & " Skipped (Name Used)"
    End Sub

End Class
