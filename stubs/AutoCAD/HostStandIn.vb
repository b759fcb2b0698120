' The CAD host stand-in: the public hooks that register a plug-in's commands and lisp functions and run them, for the host program and tests.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Host")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ToolPac.Tests")>

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class HostStandIn
        Private Shared ReadOnly CommandTable As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly CommandFlagTable As New Dictionary(Of String, Runtime.CommandFlags)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly LispTable As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly Active As New Dictionary(Of Document, String)
        Private Shared _depth As Integer

        Public Shared Event DialogShowing(form As System.Windows.Forms.Form)

        Private Sub New()
        End Sub

        Friend Shared Sub OnDialogShowing(form As System.Windows.Forms.Form)
            RaiseEvent DialogShowing(form)
        End Sub

        Public Shared ReadOnly Property Commands As IList(Of String)
            Get
                Return CommandTable.Keys.OrderBy(Function(k) k, StringComparer.OrdinalIgnoreCase).ToList().AsReadOnly()
            End Get
        End Property

        ' Every CommandMethod and LispFunction of every type in the assembly, by its global name, as the host does on loading.
        Public Shared Sub Register(asm As Assembly)
            Dim types As Type()
            Try
                types = asm.GetTypes()
            Catch ex As ReflectionTypeLoadException
                types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
            Const flags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.DeclaredOnly
            ' Every type is scanned for commands even when the assembly carries CommandClass
            ' attributes, whereas AutoCAD then searches only the classes those attributes name.
            For Each t In types
                For Each m In t.GetMethods(flags)
                    For Each a In m.GetCustomAttributes(GetType(Runtime.CommandMethodAttribute), False).Cast(Of Runtime.CommandMethodAttribute)()
                        If CommandTable.ContainsKey(a.GlobalName) Then
                            HostConsole.WriteLine("Command " & a.GlobalName.ToUpperInvariant() & " is already defined; " & t.FullName & "." & m.Name & " is skipped.")
                        Else
                            CommandTable(a.GlobalName) = m
                            CommandFlagTable(a.GlobalName) = a.Flags
                        End If
                    Next
                    For Each a In m.GetCustomAttributes(GetType(Runtime.LispFunctionAttribute), False).Cast(Of Runtime.LispFunctionAttribute)()
                        If Not LispTable.ContainsKey(a.GlobalName) Then LispTable(a.GlobalName) = m
                    Next
                Next
            Next
        End Sub

        Public Shared Sub OpenDocument(path As String)
            Core.Application.DocumentManager.OpenDrawing(path)
        End Sub

        Public Shared Sub NewDocument()
            Core.Application.DocumentManager.NewDrawing()
        End Sub

        ' Runs a command (or "(name args)" for a lisp function); the input lines answer its prompts first, and those it leaves are dropped.
        Public Shared Function Run(name As String, ParamArray input() As String) As Boolean
            Dim nodes = PromptInput.PushFront(If(input, New String() {}))
            Dim found As Boolean
            _depth += 1
            Try
                found = Execute(If(name, "").Trim())
            Finally
                _depth -= 1
                For Each n In nodes
                    If n.List IsNot Nothing Then
                        HostConsole.WriteLine("(unused input: " & n.Value & ")")
                        PromptInput.Remove(n)
                    End If
                Next
            End Try
            If _depth = 0 Then RunPending()
            Return found
        End Function

        Friend Shared Function ActiveCommandOf(doc As Document) As String
            Dim name As String = Nothing
            Active.TryGetValue(doc, name)
            Return name
        End Function

        Friend Shared Function ActiveCommandUsesPickSet(doc As Document) As Boolean
            Dim name = ActiveCommandOf(doc)
            Return name IsNot Nothing AndAlso CommandFlagTable.ContainsKey(name) AndAlso (CommandFlagTable(name) And Runtime.CommandFlags.UsePickSet) <> 0
        End Function

        ' Text sent while no command runs executes at once.
        Friend Shared Sub RunPendingIfIdle(doc As Document)
            If _depth = 0 Then RunPending()
        End Sub

        ' Each sent text goes to the front of the input: its first line runs as a command, and lines it leaves run as commands in turn.
        Private Shared Sub RunPending()
            Do
                Dim doc = Core.Application.DocumentManager.Documents().FirstOrDefault(Function(d) d.Pending.Count > 0)
                If doc Is Nothing Then Return
                Dim text = doc.Pending.Dequeue()
                Dim lines = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ChrW(10)).ToList()
                If lines.Count > 1 AndAlso lines(lines.Count - 1) = "" Then lines.RemoveAt(lines.Count - 1)
                Dim nodes = PromptInput.PushFront(lines)
                _depth += 1
                Try
                    For Each n In nodes
                        If n.List Is Nothing Then Continue For
                        PromptInput.Remove(n)
                        If n.Value.Trim() <> "" Then Execute(n.Value.Trim())
                    Next
                Finally
                    _depth -= 1
                End Try
            Loop
        End Sub

        Private Shared Function Execute(line As String) As Boolean
            If line.StartsWith("(") Then Return RunLisp(line)
            Dim name = line.TrimStart("_"c, "."c, "'"c)
            HostConsole.WriteLine("Command: " & line)
            Dim method As MethodInfo = Nothing
            If Not CommandTable.TryGetValue(name, method) Then
                HostConsole.WriteLine("Unknown command """ & name.ToUpperInvariant() & """.")
                Return False
            End If
            Dim doc = Core.Application.DocumentManager.MdiActiveDocument
            Dim globalName = CommandTable.Keys.First(Function(k) String.Equals(k, name, StringComparison.OrdinalIgnoreCase)).ToUpperInvariant()
            Dim outer As String = ActiveCommandOf(doc)
            Dim outerCancel = doc.Editor.CancelSeen
            doc.Editor.CancelSeen = False
            Active(doc) = name
            Dim failed = False
            Try
                doc.OnCommandWillStart(globalName)
                Dim target = If(method.IsStatic, Nothing, CommandObject(doc, method.DeclaringType))
                method.Invoke(target, Nothing)
            Catch ex As Exception
                failed = True
                Report(ex)
            Finally
                If outer Is Nothing Then Active.Remove(doc) Else Active(doc) = outer
            End Try
            Try
                If failed OrElse doc.Editor.CancelSeen Then doc.OnCommandCancelled(globalName) Else doc.OnCommandEnded(globalName)
            Catch ex As Exception
                Report(ex)
            End Try
            doc.Editor.CancelSeen = outerCancel
            Return True
        End Function

        ' One instance of a command's class per document, made on its first command there, as the host does for instance methods.
        Private Shared Function CommandObject(doc As Document, t As Type) As Object
            Dim obj As Object = Nothing
            If Not doc.CommandObjects.TryGetValue(t, obj) Then
                obj = Activator.CreateInstance(t, True)
                doc.CommandObjects(t) = obj
            End If
            Return obj
        End Function

        Private Shared Sub Report(ex As Exception)
            While TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing
                ex = ex.InnerException
            End While
            HostConsole.WriteLine("Unhandled exception: " & ex.GetType().FullName & ": " & ex.Message)
            Console.Error.WriteLine(ex.ToString())
        End Sub

#Region "Lisp"

        Private Shared Function RunLisp(line As String) As Boolean
            HostConsole.WriteLine("Command: " & line)
            ' Arguments are taken as literal atoms and nothing is evaluated, unlike AutoLISP,
            ' which evaluates an inner call first; for "(f (g 1))" the trims leave "f (g 1", so f
            ' receives the text "(g" and the number 1.
            Dim tokens = LispTokens(line.Trim().TrimStart("("c).TrimEnd(")"c))
            If tokens.Count = 0 Then Return False
            Dim method As MethodInfo = Nothing
            If Not LispTable.TryGetValue(tokens(0), method) Then
                HostConsole.WriteLine("; error: no function definition: " & tokens(0).ToUpperInvariant())
                Return False
            End If
            Dim args As ResultBuffer = Nothing
            If tokens.Count > 1 Then
                args = New ResultBuffer()
                For Each tok In tokens.Skip(1)
                    args.Add(LispValue(tok))
                Next
            End If
            Dim doc = Core.Application.DocumentManager.MdiActiveDocument
            Try
                doc.OnLispWillStart(line)
                Dim target = If(method.IsStatic, Nothing, CommandObject(doc, method.DeclaringType))
                Dim parameters = If(method.GetParameters().Length = 0, Nothing, New Object() {args})
                HostConsole.WriteLine(LispText(method.Invoke(target, parameters)))
            Catch ex As Exception
                Report(ex)
            Finally
                Try
                    doc.OnLispEnded()
                Catch ex As Exception
                    Report(ex)
                End Try
            End Try
            Return True
        End Function

        ' Atoms of a lisp call: "strings" (with \" and \\), numbers, T, nil and plain symbols (passed as text).
        Private Shared Function LispTokens(text As String) As List(Of String)
            Dim tokens As New List(Of String)
            Dim i = 0
            While i < text.Length
                If Char.IsWhiteSpace(text(i)) Then
                    i += 1
                ElseIf text(i) = """"c Then
                    Dim sb As New System.Text.StringBuilder("""")
                    i += 1
                    While i < text.Length AndAlso text(i) <> """"c
                        If text(i) = "\"c AndAlso i + 1 < text.Length Then i += 1
                        sb.Append(text(i))
                        i += 1
                    End While
                    i += 1
                    tokens.Add(sb.ToString())
                Else
                    Dim start = i
                    While i < text.Length AndAlso Not Char.IsWhiteSpace(text(i))
                        i += 1
                    End While
                    tokens.Add(text.Substring(start, i - start))
                End If
            End While
            Return tokens
        End Function

        Private Shared Function LispValue(token As String) As TypedValue
            Dim inv = Globalization.CultureInfo.InvariantCulture
            If token.StartsWith("""") Then Return New TypedValue(5005, token.Substring(1))
            If token.Equals("T", StringComparison.OrdinalIgnoreCase) Then Return New TypedValue(5021, True)
            If token.Equals("nil", StringComparison.OrdinalIgnoreCase) Then Return New TypedValue(5019, Nothing)
            Dim i As Integer
            If Integer.TryParse(token, Globalization.NumberStyles.Integer, inv, i) Then
                If i >= Short.MinValue AndAlso i <= Short.MaxValue Then Return New TypedValue(5003, CShort(i))
                Return New TypedValue(5010, i)
            End If
            Dim d As Double
            If Double.TryParse(token, Globalization.NumberStyles.Float, inv, d) Then Return New TypedValue(5001, d)
            Return New TypedValue(5005, token)
        End Function

        Private Shared Function LispText(value As Object) As String
            Dim inv = Globalization.CultureInfo.InvariantCulture
            If value Is Nothing Then Return "nil"
            If TypeOf value Is ResultBuffer Then
                Dim items = CType(value, ResultBuffer).AsArray()
                If items.Length = 0 Then Return "nil"
                Dim parts = items.Select(Function(tv) TypedText(tv)).ToList()
                Return If(parts.Count = 1, parts(0), "(" & String.Join(" ", parts) & ")")
            End If
            If TypeOf value Is TypedValue Then Return TypedText(CType(value, TypedValue))
            If TypeOf value Is String Then Return """" & CStr(value).Replace("\", "\\").Replace("""", "\""") & """"
            If TypeOf value Is Boolean Then Return If(CBool(value), "T", "nil")
            If TypeOf value Is Point3d Then
                Dim p = CType(value, Point3d)
                Return "(" & p.X.ToString(inv) & " " & p.Y.ToString(inv) & " " & p.Z.ToString(inv) & ")"
            End If
            Return Convert.ToString(value, inv)
        End Function

        Private Shared Function TypedText(tv As TypedValue) As String
            Select Case CInt(tv.TypeCode)
                Case 5021 : Return "T"
                Case 5019 : Return "nil"
                Case Else : Return LispText(tv.Value)
            End Select
        End Function

#End Region

    End Class

End Namespace
