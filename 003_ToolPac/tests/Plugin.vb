Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Microsoft.Win32

' The tests share one host stand-in (its documents, commands and forms), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The plug-in behind the licence, as the tests reach it: registered once with the host stand-in's own call.
Public Module Plugin
    Public ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly Loaded As New Lazy(Of Boolean)(Function()
                                                        OnUi(Sub() HostStandIn.Register(GetType(ToolPac.AppCommands).Assembly))
                                                        Return True
                                                    End Function)

    ' A new drawing for the test, no saved settings, no dialog answers.
    Public Sub Fresh()
        ' What the last test left is finalized now, not all at once when the runner unloads the tests (which Mono times out).
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Registry.CurrentUser.DeleteSubKeyTree("Software\ToolPac", False)
        If Directory.Exists(Path.Combine(Bin, "Data")) Then Directory.Delete(Path.Combine(Bin, "Data"), True)
        Dim unused = Loaded.Value
        Answer = Nothing
        OnUi(Sub()
                 ' the last test's dialogs and palettes disposed, so Mono has no windows left to finalize when the tests are unloaded
                 For Each f In Shown.Concat(System.Windows.Forms.Application.OpenForms.Cast(Of Form)).ToList
                     f.Dispose()
                 Next
                 Shown.Clear()
                 For Each d In Application.DocumentManager.Cast(Of Document).ToList
                     d.CloseAndDiscard()
                 Next
                 HostStandIn.NewDocument()
             End Sub)
    End Sub

    ' What the host wrote while act ran, on the thread that holds the forms.
    Public Function Output(act As Action) As String
        Dim was = Console.Out, sw As New StringWriter
        Console.SetOut(sw)
        Try
            OnUi(Sub()
                     Watch()
                     act()
                 End Sub)
        Finally
            Console.SetOut(was)
        End Try
        Return sw.ToString
    End Function

    ' Runs a command with its answers and gives what it wrote.
    Public Function Run(command As String, ParamArray answers As String()) As String
        Return Output(Sub() HostStandIn.Run(command, answers))
    End Function

    Public Function Reg(section As String, name As String) As Object
        Return Registry.GetValue("HKEY_CURRENT_USER\Software\ToolPac\" & section, name, Nothing)
    End Function

    Public ReadOnly Property Db As Database
        Get
            Return Application.DocumentManager.MdiActiveDocument.Database
        End Get
    End Property

    ' Adds entities to model space; gives their handles as the host's prompts take them.
    Public Function Add(ParamArray ents As Entity()) As String()
        Using tr = Db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Db), OpenMode.ForWrite), BlockTableRecord)
            For Each e In ents
                ms.AppendEntity(e)
                tr.AddNewlyCreatedDBObject(e, True)
            Next
            tr.Commit()
        End Using
        Return ents.Select(Function(e) e.Handle.Value.ToString("X")).ToArray
    End Function

    ' The entities of model space of the given type, read in a transaction.
    Public Function All(Of T As Entity)() As List(Of T)
        Using tr = Db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Db), OpenMode.ForRead), BlockTableRecord)
            Return ms.Cast(Of ObjectId).Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of T).ToList
        End Using
    End Function
End Module
