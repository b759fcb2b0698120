' The CAD host stand-in: the host program (mono Host.exe PLUGIN.dll [drawing]), which loads a plug-in as NETLOAD does and runs commands read from standard input.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Module Program

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length < 1 OrElse args.Length > 2 Then
            Console.Error.WriteLine("usage: mono Host.exe PLUGIN.dll [drawing]")
            Return 2
        End If

        Try
            If args.Length = 2 Then HostStandIn.OpenDocument(args(1)) Else HostStandIn.NewDocument()
        Catch ex As Exception
            HostConsole.WriteLine("Cannot open drawing " & args(1) & ": " & ex.GetType().FullName & ": " & ex.Message)
            Return 1
        End Try

        Dim pluginPath = Path.GetFullPath(args(0))
        Dim pluginDir = Path.GetDirectoryName(pluginPath)
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender, e)
                Dim candidate = Path.Combine(pluginDir, New AssemblyName(e.Name).Name & ".dll")
                Return If(File.Exists(candidate), Assembly.LoadFrom(candidate), Nothing)
            End Function

        Dim plugin As Assembly
        Try
            plugin = Assembly.LoadFrom(pluginPath)
        Catch ex As Exception
            HostConsole.WriteLine("Cannot load " & pluginPath & ": " & ex.GetType().FullName & ": " & ex.Message)
            Return 1
        End Try

        Dim apps = New List(Of Autodesk.AutoCAD.Runtime.IExtensionApplication)
        Dim enabled = Initialize(plugin, apps)
        If enabled Then
            HostStandIn.Register(plugin)
            HostConsole.WriteLine("Loaded " & Path.GetFileName(pluginPath) & ": " & HostStandIn.Commands.Count & " commands.")
        Else
            HostConsole.WriteLine("The plug-in stays disabled: no command is registered.")
        End If

        ' Every line comes in first; a line taken at the command prompt is a command, those its prompts take are its answers.
        Dim line = Console.In.ReadLine()
        While line IsNot Nothing
            PromptInput.Append(line)
            line = Console.In.ReadLine()
        End While
        While PromptInput.TryTake(line)
            Dim cmd = line.Trim()
            If cmd = "" Then Continue While
            If cmd.TrimStart("_"c).Equals("QUIT", StringComparison.OrdinalIgnoreCase) Then Exit While
            HostStandIn.Run(cmd)
        End While

        For Each doc In Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Documents()
            Try
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Close(doc)
            Catch ex As Exception
                HostConsole.WriteLine("Closing " & doc.Name & " failed: " & ex.GetType().FullName & ": " & ex.Message)
            End Try
        Next
        For Each app In apps
            Try
                app.Terminate()
            Catch ex As Exception
                HostConsole.WriteLine("Terminate failed: " & ex.GetType().FullName & ": " & ex.Message)
            End Try
        Next
        Return 0
    End Function

    ' Creates each IExtensionApplication of the plug-in and calls Initialize; one that throws leaves the plug-in disabled.
    Private Function Initialize(plugin As Assembly, apps As List(Of Autodesk.AutoCAD.Runtime.IExtensionApplication)) As Boolean
        Dim types As Type()
        Try
            types = plugin.GetTypes()
        Catch ex As ReflectionTypeLoadException
            types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try
        For Each t In types
            ' Every concrete class implementing IExtensionApplication is created and initialized,
            ' and the ExtensionApplication assembly attribute is never consulted, whereas AutoCAD
            ' starts only the class that attribute names when the attribute is present.
            If Not t.IsClass OrElse t.IsAbstract OrElse Not GetType(Autodesk.AutoCAD.Runtime.IExtensionApplication).IsAssignableFrom(t) Then Continue For
            Try
                Dim app = CType(Activator.CreateInstance(t), Autodesk.AutoCAD.Runtime.IExtensionApplication)
                app.Initialize()
                apps.Add(app)
            Catch ex As Exception
                Dim inner = ex
                While TypeOf inner Is TargetInvocationException AndAlso inner.InnerException IsNot Nothing
                    inner = inner.InnerException
                End While
                HostConsole.WriteLine("Initialize of " & t.FullName & " failed: " & inner.GetType().FullName & ": " & inner.Message)
                Return False
            End Try
        Next
        Return True
    End Function

End Module
