' The CAD host stand-in: the editor, whose prompts take their answers from input lines, with its option, result and selection classes.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput

    ' The answers waiting for the editor's prompts, one line each; Run and the host program fill it.
    Friend NotInheritable Class PromptInput
        Private Shared ReadOnly Lines As New LinkedList(Of String)

        Friend Shared Sub Append(line As String)
            Lines.AddLast(line)
        End Sub

        Friend Shared Function PushFront(items As IEnumerable(Of String)) As List(Of LinkedListNode(Of String))
            Dim nodes As New List(Of LinkedListNode(Of String))
            Dim last As LinkedListNode(Of String) = Nothing
            For Each item In items
                last = If(last Is Nothing, Lines.AddFirst(If(item, "")), Lines.AddAfter(last, If(item, "")))
                nodes.Add(last)
            Next
            Return nodes
        End Function

        Friend Shared Function TryTake(ByRef line As String) As Boolean
            If Lines.Count = 0 Then Return False
            line = Lines.First.Value
            Lines.RemoveFirst()
            Return True
        End Function

        Friend Shared Sub Remove(node As LinkedListNode(Of String))
            If node.List IsNot Nothing Then Lines.Remove(node)
        End Sub

        Friend Shared ReadOnly Property Count As Integer
            Get
                Return Lines.Count
            End Get
        End Property
    End Class

    ' Standard output of the command line: line ends made plain, prompts begun on a fresh line.
    Friend NotInheritable Class HostConsole
        Private Shared _atLineStart As Boolean = True

        Friend Shared Sub Write(text As String)
            If String.IsNullOrEmpty(text) Then Return
            Dim t = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
            Console.Out.Write(t)
            Console.Out.Flush()
            _atLineStart = t.EndsWith(vbLf)
        End Sub

        Friend Shared Sub WriteLine(text As String)
            If Not _atLineStart Then Console.Out.Write(vbLf)
            Console.Out.Write(If(text, "").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf) & vbLf)
            Console.Out.Flush()
            _atLineStart = True
        End Sub
    End Class

    ''' <summary>
    ''' The five values match AutoCAD's PromptStatus codes, but AutoCAD also defines Modeless and
    ''' Other, which this stub lacks.
    ''' </summary>
    Public Enum PromptStatus
        None = 5000
        OK = 5100
        [Error] = -5001
        Cancel = -5002
        Keyword = -5005
    End Enum

    Public NotInheritable Class KeywordCollection
        Private ReadOnly _items As New List(Of String)
        Private _default As String = ""

        Friend Sub New()
        End Sub

        Public Sub Add(globalName As String)
            _items.Add(globalName)
        End Sub

        Public Property [Default] As String
            Get
                Return _default
            End Get
            Set(value As String)
                _default = If(value, "")
            End Set
        End Property

        Public Function GetDisplayString(showNoDefault As Boolean) As String
            If _items.Count = 0 Then Return ""
            Dim s = "[" & String.Join("/", _items) & "]"
            If Not showNoDefault AndAlso _default <> "" Then s &= " <" & _default & ">"
            Return s
        End Function

        Friend ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ' Whole word, then the capital letters that mark the short form, then a unique leading part; case is ignored.
        Friend Function Match(input As String) As String
            Dim s = If(input, "").Trim().TrimStart("_"c)
            If s = "" Then Return Nothing
            For Each k In _items
                If String.Equals(k, s, StringComparison.OrdinalIgnoreCase) Then Return k
            Next
            For Each k In _items
                Dim caps = New String(k.Where(Function(c) Char.IsUpper(c)).ToArray())
                If caps <> "" AndAlso caps.Length < k.Length AndAlso String.Equals(caps, s, StringComparison.OrdinalIgnoreCase) Then Return k
            Next
            Dim found = _items.Where(Function(k) k.StartsWith(s, StringComparison.OrdinalIgnoreCase)).ToList()
            Return If(found.Count = 1, found(0), Nothing)
        End Function
    End Class

#Region "Options"

    Public MustInherit Class PromptOptions
        Private ReadOnly _keywords As New KeywordCollection()
        Friend Message As String

        Friend Sub New(message As String)
            Me.Message = message
        End Sub

        Public ReadOnly Property Keywords As KeywordCollection
            Get
                Return _keywords
            End Get
        End Property
    End Class

    Public Class PromptCornerOptions
        Inherits PromptOptions
        Public Property AllowNone As Boolean
        Public Property BasePoint As Point3d

        Public Sub New(message As String, basePoint As Point3d)
            MyBase.New(message)
            Me.BasePoint = basePoint
        End Sub

        Friend Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptPointOptions
        Inherits PromptCornerOptions
        Public Property UseBasePoint As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public MustInherit Class PromptNumericalOptions
        Inherits PromptOptions
        Public Property AllowArbitraryInput As Boolean
        Public Property AllowNegative As Boolean = True
        Public Property AllowNone As Boolean
        Public Property AllowZero As Boolean = True

        Friend Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptDoubleOptions
        Inherits PromptNumericalOptions
        Private _default As Double
        Friend UseDefaultValue As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property DefaultValue As Double
            Get
                Return _default
            End Get
            Set(value As Double)
                _default = value
                UseDefaultValue = True
            End Set
        End Property
    End Class

    Public Class PromptDistanceOptions
        Inherits PromptDoubleOptions
        Public Property BasePoint As Point3d
        Public Property Only2d As Boolean
        Public Property UseBasePoint As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptAngleOptions
        Inherits PromptDoubleOptions
        Public Property BasePoint As Point3d
        Public Property UseAngleBase As Boolean
        Public Property UseBasePoint As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptIntegerOptions
        Inherits PromptNumericalOptions
        Private _default As Integer
        Friend UseDefaultValue As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property DefaultValue As Integer
            Get
                Return _default
            End Get
            Set(value As Integer)
                _default = value
                UseDefaultValue = True
            End Set
        End Property
    End Class

    Public Class PromptEntityOptions
        Inherits PromptOptions
        Friend ReadOnly Allowed As New List(Of KeyValuePair(Of Type, Boolean))
        Friend RejectMessage As String = "*Invalid selection*"
        Public Property AllowNone As Boolean
        Public Property AllowObjectOnLockedLayer As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' No order is checked here. AutoCAD throws when AddAllowedClass is called before
        ''' SetRejectMessage, while this stub accepts the call at any time and falls back to
        ''' "*Invalid selection*" as the reject message.
        ''' </summary>
        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            Allowed.Add(New KeyValuePair(Of Type, Boolean)(type, exactMatch))
        End Sub

        Public Sub SetRejectMessage(message As String)
            RejectMessage = message
        End Sub
    End Class

    Public Class PromptNestedEntityOptions
        Inherits PromptOptions

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptKeywordOptions
        Inherits PromptOptions
        Public Property AllowNone As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptStringOptions
        Inherits PromptOptions
        Private _default As String = ""
        Public Property UseDefaultValue As Boolean
        Public Property AllowSpaces As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property DefaultValue As String
            Get
                Return _default
            End Get
            Set(value As String)
                _default = If(value, "")
                UseDefaultValue = True
            End Set
        End Property
    End Class

    Public Class SelectionTextInputEventArgs
        Inherits EventArgs
        Private ReadOnly _input As String

        Friend Sub New(input As String)
            _input = input
        End Sub

        Public ReadOnly Property Input As String
            Get
                Return _input
            End Get
        End Property
    End Class

    Public Class PromptSelectionOptions
        Private ReadOnly _keywords As New KeywordCollection()
        Public Property MessageForAdding As String = "Select objects:"
        Public Property MessageForRemoval As String = "Remove objects:"
        Public Event KeywordInput As EventHandler(Of SelectionTextInputEventArgs)

        Public Sub New()
        End Sub

        Public ReadOnly Property Keywords As KeywordCollection
            Get
                Return _keywords
            End Get
        End Property

        Friend Sub OnKeywordInput(keyword As String)
            RaiseEvent KeywordInput(Me, New SelectionTextInputEventArgs(keyword))
        End Sub
    End Class

#End Region

#Region "Results"

    Public Class PromptResult
        Private ReadOnly _status As PromptStatus
        Private ReadOnly _string As String

        Friend Sub New(status As PromptStatus, Optional stringResult As String = "")
            _status = status
            _string = If(stringResult, "")
        End Sub

        Public ReadOnly Property Status As PromptStatus
            Get
                Return _status
            End Get
        End Property

        Public ReadOnly Property StringResult As String
            Get
                Return _string
            End Get
        End Property
    End Class

    Public Class PromptDoubleResult
        Inherits PromptResult
        Private ReadOnly _value As Double

        Friend Sub New(status As PromptStatus, Optional value As Double = 0, Optional stringResult As String = "")
            MyBase.New(status, stringResult)
            _value = value
        End Sub

        Public ReadOnly Property Value As Double
            Get
                Return _value
            End Get
        End Property
    End Class

    Public Class PromptIntegerResult
        Inherits PromptResult
        Private ReadOnly _value As Integer

        Friend Sub New(status As PromptStatus, Optional value As Integer = 0, Optional stringResult As String = "")
            MyBase.New(status, stringResult)
            _value = value
        End Sub

        Public ReadOnly Property Value As Integer
            Get
                Return _value
            End Get
        End Property
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Private ReadOnly _value As Point3d

        Friend Sub New(status As PromptStatus, value As Point3d, Optional stringResult As String = "")
            MyBase.New(status, stringResult)
            _value = value
        End Sub

        Public ReadOnly Property Value As Point3d
            Get
                Return _value
            End Get
        End Property
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Private ReadOnly _id As ObjectId
        Private ReadOnly _picked As Point3d

        Friend Sub New(status As PromptStatus, id As ObjectId, picked As Point3d, Optional stringResult As String = "")
            MyBase.New(status, stringResult)
            _id = id
            _picked = picked
        End Sub

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return _id
            End Get
        End Property

        Public ReadOnly Property PickedPoint As Point3d
            Get
                Return _picked
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Unlike AutoCAD's PromptNestedEntityResult, this class has no GetContainers or Transform. So
    ''' a nested pick here carries only the entity id and pick point, with no block container path
    ''' or transformation matrix.
    ''' </summary>
    Public Class PromptNestedEntityResult
        Inherits PromptEntityResult

        Friend Sub New(status As PromptStatus, id As ObjectId, picked As Point3d, Optional stringResult As String = "")
            MyBase.New(status, id, picked, stringResult)
        End Sub
    End Class

    ''' <summary>
    ''' Only the id array is kept. AutoCAD's SelectionSet also offers Count, an indexer and
    ''' enumeration of SelectedObject entries, which this stub does not provide.
    ''' </summary>
    Public Class SelectionSet
        Private ReadOnly _ids As ObjectId()

        Friend Sub New(ids As IEnumerable(Of ObjectId))
            _ids = ids.ToArray()
        End Sub

        Public Shared Function FromObjectIds(ids As ObjectId()) As SelectionSet
            Return New SelectionSet(If(ids, New ObjectId() {}))
        End Function

        Public Function GetObjectIds() As ObjectId()
            Return CType(_ids.Clone(), ObjectId())
        End Function
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult
        Private ReadOnly _value As SelectionSet

        Friend Sub New(status As PromptStatus, value As SelectionSet, Optional stringResult As String = "")
            MyBase.New(status, stringResult)
            _value = value
        End Sub

        Public ReadOnly Property Value As SelectionSet
            Get
                Return _value
            End Get
        End Property
    End Class

#End Region

#Region "Selection filter"

    Public Class SelectionFilter
        Private ReadOnly _values As TypedValue()

        Public Sub New(value As TypedValue())
            _values = If(value, New TypedValue() {})
        End Sub

        ' Top level is an implicit AND; -4 gives <AND/<OR/<XOR/<NOT groups and relational tests on the next item.
        Friend Function Matches(ent As Entity, modelSpaceId As ObjectId) As Boolean
            Dim i = 0
            Return EvalGroup(ent, modelSpaceId, i, Nothing, "AND")
        End Function

        Private Function EvalGroup(ent As Entity, msId As ObjectId, ByRef i As Integer, closer As String, mode As String) As Boolean
            Dim results As New List(Of Boolean)
            Dim rel As String = Nothing
            While i < _values.Length
                Dim tv = _values(i)
                i += 1
                If CInt(tv.TypeCode) = -4 Then
                    Dim op = CStr(tv.Value).Trim().ToUpperInvariant()
                    Select Case op
                        Case "<AND", "<OR", "<XOR", "<NOT"
                            results.Add(EvalGroup(ent, msId, i, op.Substring(1) & ">", op.Substring(1)))
                        Case "AND>", "OR>", "XOR>", "NOT>"
                            If op = closer Then Exit While
                        Case "*", "=", "!=", "/=", "<>", "<", "<=", ">", ">=", "&", "&="
                            rel = op
                    End Select
                Else
                    results.Add(TestItem(ent, msId, tv, rel))
                    rel = Nothing
                End If
            End While
            Select Case mode
                Case "OR" : Return results.Any(Function(r) r)
                Case "XOR" : Return results.Where(Function(r) r).Count() = 1
                Case "NOT" : Return results.Count > 0 AndAlso Not results(0)
                Case Else : Return results.All(Function(r) r)
            End Select
        End Function

        ''' <summary>
        ''' Only group codes 0, 2, 6, 8, 62, 67 and 1001 are tested here. Any other code leaves
        ''' actual at Nothing, so that item fails to match, whereas AutoCAD tests such codes against
        ''' the entity's data.
        ''' </summary>
        Private Shared Function TestItem(ent As Entity, msId As ObjectId, tv As TypedValue, rel As String) As Boolean
            If rel = "*" Then Return True
            Dim actual As Object = Nothing
            Select Case CInt(tv.TypeCode)
                Case 0 : actual = ent.ObjectId.ObjectClass.DxfName
                Case 2 : If TypeOf ent Is BlockReference Then actual = CType(ent, BlockReference).Name
                Case 6 : actual = ent.Linetype
                Case 8 : actual = ent.Layer
                Case 62 : actual = ent.ColorIndex
                Case 67 : actual = If(ent.OwnerId = msId, 0, 1)
                Case 1001 ' entities holding xdata of a matching application
                    Return ent._xdata IsNot Nothing AndAlso ent._xdata.Any(Function(x) x.TypeCode = 1001 AndAlso WildMatch(CStr(x.Value), CStr(tv.Value)))
            End Select
            If actual Is Nothing Then Return False
            If TypeOf actual Is String Then
                Dim ok = WildMatch(CStr(actual), CStr(tv.Value))
                Return If(rel = "!=" OrElse rel = "/=" OrElse rel = "<>", Not ok, ok)
            End If
            Dim a = Convert.ToDouble(actual, Globalization.CultureInfo.InvariantCulture)
            Dim b = Convert.ToDouble(tv.Value, Globalization.CultureInfo.InvariantCulture)
            Select Case rel
                Case "!=", "/=", "<>" : Return a <> b
                Case "<" : Return a < b
                Case "<=" : Return a <= b
                Case ">" : Return a > b
                Case ">=" : Return a >= b
                Case "&" : Return (CLng(a) And CLng(b)) <> 0
                Case "&=" : Return (CLng(a) And CLng(b)) = CLng(b)
                Case Else : Return a = b
            End Select
        End Function

        ' The host's wildcards: * ? # @ . [..] ~ ` and comma-separated alternatives, case ignored.
        Friend Shared Function WildMatch(text As String, pattern As String) As Boolean
            For Each alt In If(pattern, "").Split(","c)
                Dim p = alt.Trim()
                Dim negate = p.Length > 1 AndAlso p.StartsWith("~")
                If negate Then p = p.Substring(1)
                Dim rx As New System.Text.StringBuilder("^")
                Dim i = 0
                While i < p.Length
                    Dim c = p(i)
                    Select Case c
                        Case "*"c : rx.Append(".*")
                        Case "?"c : rx.Append(".")
                        Case "#"c : rx.Append("[0-9]")
                        Case "@"c : rx.Append("[A-Za-z]")
                        Case "."c : rx.Append("[^A-Za-z0-9]")
                        Case "`"c
                            If i + 1 < p.Length Then i += 1 : rx.Append(System.Text.RegularExpressions.Regex.Escape(p(i).ToString()))
                        Case "["c
                            Dim close = p.IndexOf("]"c, i + 1)
                            If close < 0 Then
                                rx.Append("\[")
                            Else
                                Dim body = p.Substring(i + 1, close - i - 1)
                                Dim neg = body.StartsWith("~")
                                If neg Then body = body.Substring(1)
                                rx.Append("[" & If(neg, "^", "") & body.Replace("\", "\\").Replace("^", "\^") & "]")
                                i = close
                            End If
                        Case Else : rx.Append(System.Text.RegularExpressions.Regex.Escape(c.ToString()))
                    End Select
                    i += 1
                End While
                rx.Append("$")
                Dim hit = System.Text.RegularExpressions.Regex.IsMatch(If(text, ""), rx.ToString(), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If hit Xor negate Then Return True
            Next
            Return False
        End Function
    End Class

#End Region

#Region "Point monitor"

    Public Class InputPointContext
        Private ReadOnly _picked As FullSubentityPath()

        Friend Sub New(picked As FullSubentityPath())
            _picked = picked
        End Sub

        Public Function GetPickedEntities() As FullSubentityPath()
            Return _picked
        End Function
    End Class

    Public Class PointMonitorEventArgs
        Inherits EventArgs
        Private ReadOnly _context As InputPointContext
        Friend ReadOnly ToolTip As New System.Text.StringBuilder()

        Friend Sub New(context As InputPointContext)
            _context = context
        End Sub

        Public ReadOnly Property Context As InputPointContext
            Get
                Return _context
            End Get
        End Property

        Public Sub AppendToolTipText(value As String)
            ToolTip.Append(value)
        End Sub
    End Class

#End Region

    Public NotInheritable Class Editor
        Private ReadOnly _doc As Document
        Friend ImpliedIds As ObjectId() = New ObjectId() {}
        Friend CancelSeen As Boolean
        Public Event PointMonitor As EventHandler(Of PointMonitorEventArgs)

        Friend Sub New(doc As Document)
            _doc = doc
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return _doc
            End Get
        End Property

        Private ReadOnly Property Db As Database
            Get
                Return _doc.Database
            End Get
        End Property

        Public Sub WriteMessage(message As String)
            HostConsole.Write(message)
        End Sub

        ' The temporary vectors on screen (from, to) until the next regeneration (stand-in only, for tests).
        Public ReadOnly Property Vectors As New List(Of Point3d())

        Public Sub Regen()
            Vectors.Clear()
        End Sub

        ''' <summary>
        ''' The body is empty, unlike AutoCAD, where UpdateScreen refreshes the drawing display.
        ''' </summary>
        Public Sub UpdateScreen()
        End Sub

        ''' <summary>
        ''' The color and drawHighlighted arguments are ignored and nothing is drawn. The from/to
        ''' pair is only recorded in Vectors, which Regen empties, unlike AutoCAD, which shows a
        ''' temporary vector in the drawing window.
        ''' </summary>
        Public Sub DrawVector(from As Point3d, [to] As Point3d, color As Integer, drawHighlighted As Boolean)
            Vectors.Add({from, [to]})
        End Sub

        ' The view of the drawing window is the drawing's "*Active" viewport.
        Private Function ActiveViewport() As ViewportTableRecord
            Return TryCast(Db.TableOf(Of ViewportTableRecord)().Lookup("*Active"), ViewportTableRecord)
        End Function

        ''' <summary>
        ''' Only the centre point, height and width are copied from the "*Active" viewport. Other
        ''' properties of the view, such as view direction, target and twist, keep the defaults of a
        ''' new ViewTableRecord, unlike AutoCAD, which returns the full current view. If no
        ''' "*Active" record exists, an all-default record is returned.
        ''' </summary>
        Public Function GetCurrentView() As ViewTableRecord
            Dim vp = ActiveViewport()
            Dim v As New ViewTableRecord()
            If vp IsNot Nothing Then v.CenterPoint = vp.CenterPoint : v.Height = vp.Height : v.Width = vp.Width
            Return v
        End Function

        ''' <summary>
        ''' Only the centre point, height and width of the given record reach the viewport. Its view
        ''' direction, target and twist are ignored, unlike AutoCAD, which applies the whole view.
        ''' </summary>
        Public Sub SetCurrentView(value As ViewTableRecord)
            Dim vp = ActiveViewport()
            If value Is Nothing OrElse vp Is Nothing OrElse value.Height <= 0 OrElse value.Width <= 0 Then Throw New Runtime.Exception(CType(5, Runtime.ErrorStatus), "eInvalidInput")
            vp.CenterPoint = value.CenterPoint : vp.Height = value.Height : vp.Width = value.Width
        End Sub

        ' Runs a command at once, inside the current one: the first value names it, the rest answer its prompts
        ' (text as typed, "" for Enter, points as x,y,z, numbers, entities by handle); an unknown command is refused.
        Public Sub Command(ParamArray parameter() As Object)
            If parameter Is Nothing OrElse parameter.Length = 0 Then Return
            Dim inv = Globalization.CultureInfo.InvariantCulture
            Dim texts = parameter.Select(Function(p)
                                             If TypeOf p Is Point3d Then
                                                 Dim q = CType(p, Point3d)
                                                 Return q.X.ToString(inv) & "," & q.Y.ToString(inv) & "," & q.Z.ToString(inv)
                                             End If
                                             If TypeOf p Is Point2d Then Return CType(p, Point2d).X.ToString(inv) & "," & CType(p, Point2d).Y.ToString(inv)
                                             If TypeOf p Is ObjectId Then Return CType(p, ObjectId).Handle.Value.ToString("X")
                                             Return Convert.ToString(p, inv)
                                         End Function).ToArray()
            If Not HostStandIn.Run(texts(0), texts.Skip(1).ToArray()) Then Throw New Runtime.Exception(CType(5, Runtime.ErrorStatus), "eInvalidInput: " & texts(0))
        End Sub

#Region "Reading answers"

        ' Shows the prompt with its answer; False means Cancel (*Cancel* or no more input).
        Private Function Ask(message As String, keywords As KeywordCollection, defaultText As String, ByRef answer As String) As Boolean
            Dim shown = If(message, "").Trim(ChrW(13), ChrW(10), " "c)
            If keywords IsNot Nothing AndAlso keywords.Count > 0 Then shown &= " " & keywords.GetDisplayString(True)
            If keywords IsNot Nothing AndAlso keywords.Default <> "" Then
                shown &= " <" & keywords.Default & ">"
            ElseIf defaultText IsNot Nothing Then
                shown &= " <" & defaultText & ">"
            End If
            Dim line As String = Nothing
            If Not PromptInput.TryTake(line) Then
                HostConsole.WriteLine(shown & " *Cancel*")
                CancelSeen = True
                Return False
            End If
            HostConsole.WriteLine(shown & " " & line)
            answer = line.Trim()
            If answer.Equals("*Cancel*", StringComparison.OrdinalIgnoreCase) Then
                CancelSeen = True
                Return False
            End If
            Return True
        End Function

        Private Shared Function Num(d As Double) As String
            Return d.ToString("0.0000", Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Shared Function TryNumber(s As String, ByRef value As Double) As Boolean
            Return Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value)
        End Function

        ' x,y[,z] or @dx,dy[,dz] from the last point.
        Private Function TryPoint(s As String, ByRef p As Point3d) As Boolean
            Dim t = s.Trim()
            Dim relative = t.StartsWith("@")
            If relative Then t = t.Substring(1)
            Dim parts = t.Split(","c)
            If parts.Length < 2 OrElse parts.Length > 3 Then Return False
            Dim v(2) As Double
            For i = 0 To parts.Length - 1
                If Not TryNumber(parts(i).Trim(), v(i)) Then Return False
            Next
            p = New Point3d(v(0), v(1), v(2))
            If relative Then
                Dim last = LastPoint
                p = New Point3d(last.X + v(0), last.Y + v(1), last.Z + v(2))
            End If
            Return True
        End Function

        Private Property LastPoint As Point3d
            Get
                Return CType(Core.Application.GetSystemVariable("LASTPOINT"), Point3d)
            End Get
            Set(value As Point3d)
                Core.Application.SetSystemVariable("LASTPOINT", value)
            End Set
        End Property

        Private Sub PointTaken(p As Point3d)
            LastPoint = p
            Dim picked = New List(Of FullSubentityPath)
            Using tr = Db.TransactionManager.StartTransaction()
                For Each id In SpaceIds(tr, False)
                    Dim ent = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                    If ent IsNot Nothing AndAlso DistanceFrom(ent, p) <= 0.000001 Then picked.Add(EntityPath(id))
                Next
                tr.Commit()
            End Using
            Dim e As New PointMonitorEventArgs(New InputPointContext(picked.ToArray()))
            ' The event is raised once for each accepted point, after LASTPOINT is set, with the
            ' entities lying on that point as picked paths. AutoCAD raises PointMonitor as the
            ' cursor moves. Tooltip text is printed as a "[tooltip]" line instead of being shown
            ' at the cursor.
            RaiseEvent PointMonitor(Me, e)
            If e.ToolTip.Length > 0 Then HostConsole.WriteLine("[tooltip] " & e.ToolTip.ToString())
        End Sub

        Private Shared Function EntityPath(id As ObjectId) As FullSubentityPath
            Return New FullSubentityPath(New ObjectId() {id}, New SubentityId(SubentityType.Null, IntPtr.Zero))
        End Function

#End Region

#Region "Point, corner, number, angle, distance, keyword and string prompts"

        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Return AskPoint(options, options.AllowNone)
        End Function

        Public Function GetCorner(options As PromptCornerOptions) As PromptPointResult
            Return AskPoint(options, options.AllowNone)
        End Function

        Private Function AskPoint(options As PromptOptions, allowNone As Boolean) As PromptPointResult
            Do
                Dim a As String = Nothing
                If Not Ask(options.Message, options.Keywords, Nothing, a) Then Return New PromptPointResult(PromptStatus.Cancel, Point3d.Origin)
                If a = "" Then
                    If options.Keywords.Default <> "" Then Return New PromptPointResult(PromptStatus.Keyword, Point3d.Origin, options.Keywords.Default)
                    Return New PromptPointResult(PromptStatus.None, Point3d.Origin)
                End If
                Dim p As Point3d
                If TryPoint(a, p) Then
                    PointTaken(p)
                    Return New PromptPointResult(PromptStatus.OK, p)
                End If
                Dim kw = options.Keywords.Match(a)
                If kw IsNot Nothing Then Return New PromptPointResult(PromptStatus.Keyword, Point3d.Origin, kw)
                HostConsole.WriteLine("Invalid point.")
            Loop
        End Function

        Public Function GetDouble(options As PromptDoubleOptions) As PromptDoubleResult
            Return AskDouble(options, Function(a As String, ByRef v As Double) TryNumber(a, v))
        End Function

        Public Function GetDistance(options As PromptDistanceOptions) As PromptDoubleResult
            Return AskDouble(options,
                Function(a As String, ByRef v As Double)
                    If TryNumber(a, v) Then Return True
                    Dim p, b As Point3d
                    If Not PointFromBase(a, options.UseBasePoint, options.BasePoint, b, p) Then Return False
                    v = If(options.Only2d, Math.Sqrt((p.X - b.X) ^ 2 + (p.Y - b.Y) ^ 2), p.DistanceTo(b))
                    Return True
                End Function)
        End Function

        ''' <summary>
        ''' A typed number is always read as degrees and converted to radians, whatever the AUNITS
        ''' system variable says, unlike AutoCAD, which reads typed angles in the current angle
        ''' units.
        ''' </summary>
        Public Function GetAngle(options As PromptAngleOptions) As PromptDoubleResult
            Dim baseAngle = If(options.UseAngleBase, 0.0, CDbl(Core.Application.GetSystemVariable("ANGBASE")))
            Return AskDouble(options,
                Function(a As String, ByRef v As Double)
                    If TryNumber(a, v) Then
                        v = v * Math.PI / 180.0 + baseAngle
                    Else
                        Dim p, b As Point3d
                        If Not PointFromBase(a, options.UseBasePoint, options.BasePoint, b, p) Then Return False
                        v = Math.Atan2(p.Y - b.Y, p.X - b.X)
                    End If
                    v = v Mod (2 * Math.PI)
                    If v < 0 Then v += 2 * Math.PI
                    Return True
                End Function)
        End Function

        ' The typed point p and the base b it is measured from: the options' base point, or (without one) the typed point, p then being the next answer.
        Private Function PointFromBase(a As String, useBasePoint As Boolean, basePoint As Point3d, ByRef b As Point3d, ByRef p As Point3d) As Boolean
            If Not TryPoint(a, p) Then Return False
            b = basePoint
            If Not useBasePoint Then
                b = p
                If Not SecondPoint(p) Then Return False
            End If
            Return True
        End Function

        ' A distance or angle given by two points: the typed one is the first, the next answer the second.
        Private Function SecondPoint(ByRef p As Point3d) As Boolean
            Dim a As String = Nothing
            If Not Ask("Specify second point:", Nothing, Nothing, a) Then Return False
            If Not TryPoint(a, p) Then Return False
            LastPoint = p
            Return True
        End Function

        Private Delegate Function NumberParser(Of T)(a As String, ByRef v As T) As Boolean

        Private Function AskDouble(options As PromptDoubleOptions, parse As NumberParser(Of Double)) As PromptDoubleResult
            Return AskNumber(options, options.UseDefaultValue, options.DefaultValue, If(options.UseDefaultValue, Num(options.DefaultValue), Nothing), parse, "Requires numeric value.",
                             Function(status As PromptStatus, v As Double, stringResult As String) New PromptDoubleResult(status, v, stringResult))
        End Function

        Public Function GetInteger(options As PromptIntegerOptions) As PromptIntegerResult
            Return AskNumber(options, options.UseDefaultValue, options.DefaultValue, If(options.UseDefaultValue, options.DefaultValue.ToString(Globalization.CultureInfo.InvariantCulture), Nothing),
                             Function(a As String, ByRef v As Integer) Integer.TryParse(a, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, v), "Requires an integer value.",
                             Function(status As PromptStatus, v As Integer, stringResult As String) New PromptIntegerResult(status, v, stringResult))
        End Function

        ' The numeric prompt loop shared by GetDouble/GetDistance/GetAngle and GetInteger: default, keywords, zero/negative checks.
        Private Function AskNumber(Of T As Structure, R)(options As PromptNumericalOptions, useDefault As Boolean, defaultValue As T, defaultText As String, parse As NumberParser(Of T), notNumber As String,
                                                        result As Func(Of PromptStatus, T, String, R)) As R
            Do
                Dim a As String = Nothing
                If Not Ask(options.Message, options.Keywords, defaultText, a) Then
                    Return result(PromptStatus.Cancel, Nothing, "")
                End If
                If a = "" Then
                    If useDefault Then Return result(PromptStatus.OK, defaultValue, "")
                    If options.Keywords.Default <> "" Then Return result(PromptStatus.Keyword, Nothing, options.Keywords.Default)
                    Return result(PromptStatus.None, Nothing, "")
                End If
                Dim v As T = Nothing
                If parse(a, v) Then
                    Dim d As Double = Convert.ToDouble(v)
                    If Not options.AllowZero AndAlso d = 0 Then
                        HostConsole.WriteLine("Requires a nonzero value.")
                    ElseIf Not options.AllowNegative AndAlso d < 0 Then
                        HostConsole.WriteLine("Value must be positive.")
                    Else
                        Return result(PromptStatus.OK, v, "")
                    End If
                Else
                    Dim kw = options.Keywords.Match(a)
                    If kw IsNot Nothing Then Return result(PromptStatus.Keyword, Nothing, kw)
                    If options.AllowArbitraryInput Then Return result(PromptStatus.Keyword, Nothing, a)
                    HostConsole.WriteLine(notNumber)
                End If
            Loop
        End Function

        Public Function GetKeywords(options As PromptKeywordOptions) As PromptResult
            Do
                Dim a As String = Nothing
                If Not Ask(options.Message, options.Keywords, Nothing, a) Then Return New PromptResult(PromptStatus.Cancel)
                If a = "" Then
                    If options.Keywords.Default <> "" Then Return New PromptResult(PromptStatus.OK, options.Keywords.Default)
                    Return New PromptResult(PromptStatus.None)
                End If
                Dim kw = options.Keywords.Match(a)
                If kw IsNot Nothing Then Return New PromptResult(PromptStatus.OK, kw)
                HostConsole.WriteLine("Invalid option keyword.")
            Loop
        End Function

        Public Function GetString(options As PromptStringOptions) As PromptResult
            Dim a As String = Nothing
            If Not Ask(options.Message, options.Keywords, If(options.UseDefaultValue AndAlso options.DefaultValue <> "", options.DefaultValue, Nothing), a) Then
                Return New PromptResult(PromptStatus.Cancel)
            End If
            If a = "" AndAlso options.UseDefaultValue Then Return New PromptResult(PromptStatus.OK, options.DefaultValue)
            Dim kw = options.Keywords.Match(a)
            If kw IsNot Nothing Then Return New PromptResult(PromptStatus.Keyword, kw)
            If Not options.AllowSpaces AndAlso a.Contains(" ") Then a = a.Substring(0, a.IndexOf(" "c))
            Return New PromptResult(PromptStatus.OK, a)
        End Function

#End Region

#Region "Entities and selections"

        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Dim r = AskEntity(options.Message, options.Keywords, options, False)
            Return New PromptEntityResult(r.Status, r.ObjectId, r.PickedPoint, r.StringResult)
        End Function

        Public Function GetNestedEntity(options As PromptNestedEntityOptions) As PromptNestedEntityResult
            Return AskEntity(options.Message, options.Keywords, Nothing, True)
        End Function

        ' An entity by its hex handle, optionally followed by a pick point (`2A 1,2`).
        Private Function AskEntity(message As String, keywords As KeywordCollection, options As PromptEntityOptions, nested As Boolean) As PromptNestedEntityResult
            Do
                Dim a As String = Nothing
                If Not Ask(message, keywords, Nothing, a) Then Return New PromptNestedEntityResult(PromptStatus.Cancel, ObjectId.Null, Point3d.Origin)
                If a = "" Then
                    If keywords.Default <> "" Then Return New PromptNestedEntityResult(PromptStatus.Keyword, ObjectId.Null, Point3d.Origin, keywords.Default)
                    Return New PromptNestedEntityResult(PromptStatus.None, ObjectId.Null, Point3d.Origin)
                End If
                Dim parts = a.Split(New Char() {" "c}, 2, StringSplitOptions.RemoveEmptyEntries)
                Dim id = FindHandle(parts(0))
                If id.IsNull Then
                    Dim kw = keywords.Match(a)
                    If kw IsNot Nothing Then Return New PromptNestedEntityResult(PromptStatus.Keyword, ObjectId.Null, Point3d.Origin, kw)
                    HostConsole.WriteLine("*Invalid selection*")
                    Continue Do
                End If
                Dim near As Point3d
                Dim hasNear = parts.Length > 1 AndAlso TryPoint(parts(1), near)
                Dim picked As Point3d
                Dim reject As String = Nothing
                Using tr = Db.TransactionManager.StartTransaction()
                    Dim ent = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                    If ent Is Nothing Then
                        reject = "*Invalid selection*"
                    ElseIf Not nested AndAlso ent.OwnerId <> Db.CurrentSpaceId Then
                        reject = "*Invalid selection*"
                    ElseIf options IsNot Nothing AndAlso options.Allowed.Count > 0 AndAlso
                        Not options.Allowed.Any(Function(k) If(k.Value, ent.GetType() Is k.Key, k.Key.IsInstanceOfType(ent))) Then
                        reject = options.RejectMessage
                    ElseIf options IsNot Nothing AndAlso Not options.AllowObjectOnLockedLayer AndAlso OnLockedLayer(tr, ent) Then
                        reject = "1 was on a locked layer."
                    Else
                        picked = PickPoint(ent, If(hasNear, near, ExtentsCentre(ent)))
                    End If
                    tr.Commit()
                End Using
                If reject Is Nothing Then Return New PromptNestedEntityResult(PromptStatus.OK, id, picked)
                HostConsole.WriteLine(reject.Trim(ChrW(13), ChrW(10)))
            Loop
        End Function

        Private Function FindHandle(text As String) As ObjectId
            Dim h As Long
            If Not Long.TryParse(text, Globalization.NumberStyles.AllowHexSpecifier, Globalization.CultureInfo.InvariantCulture, h) OrElse h <= 0 Then Return ObjectId.Null
            Try
                Dim id = Db.GetObjectId(False, New Handle(h), 0)
                If id.IsNull OrElse id.IsErased Then Return ObjectId.Null
                Return id
            Catch ex As Exception
                Return ObjectId.Null
            End Try
        End Function

        Public Function GetSelection() As PromptSelectionResult
            Return AskSelection(New PromptSelectionOptions(), Nothing)
        End Function

        Public Function GetSelection(filter As SelectionFilter) As PromptSelectionResult
            Return AskSelection(New PromptSelectionOptions(), filter)
        End Function

        Public Function GetSelection(options As PromptSelectionOptions) As PromptSelectionResult
            Return AskSelection(options, Nothing)
        End Function

        Public Function GetSelection(options As PromptSelectionOptions, filter As SelectionFilter) As PromptSelectionResult
            Return AskSelection(options, filter)
        End Function

        ' Handles separated by spaces or commas, or ALL; a command flagged UsePickSet takes the implied selection first.
        Private Function AskSelection(options As PromptSelectionOptions, filter As SelectionFilter) As PromptSelectionResult
            If HostStandIn.ActiveCommandUsesPickSet(_doc) AndAlso ImpliedIds.Length > 0 Then
                Dim implied = Filtered(ImpliedIds, filter, True)
                ImpliedIds = New ObjectId() {}
                If implied.Count > 0 Then
                    HostConsole.WriteLine(options.MessageForAdding.Trim(ChrW(13), ChrW(10), " "c) & " (implied selection: " & implied.Count & " found)")
                    Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(implied))
                End If
            End If
            Do
                Dim a As String = Nothing
                If Not Ask(options.MessageForAdding, Nothing, Nothing, a) Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
                If a = "" Then Return New PromptSelectionResult(PromptStatus.None, Nothing)
                Dim kw = options.Keywords.Match(a)
                If kw IsNot Nothing Then
                    options.OnKeywordInput(kw)
                    Continue Do
                End If
                Dim candidates As New List(Of ObjectId)
                If a.Equals("ALL", StringComparison.OrdinalIgnoreCase) Then
                    Using tr = Db.TransactionManager.StartTransaction()
                        candidates.AddRange(SpaceIds(tr, False))
                        tr.Commit()
                    End Using
                Else
                    Dim bad = False
                    For Each h In a.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                        Dim id = FindHandle(h)
                        If id.IsNull Then bad = True Else If Not candidates.Contains(id) Then candidates.Add(id)
                    Next
                    If bad Then HostConsole.WriteLine("*Invalid selection*")
                End If
                Dim ids = Filtered(candidates, filter, True)
                HostConsole.WriteLine(ids.Count & " found")
                If ids.Count = 0 Then Return New PromptSelectionResult(PromptStatus.None, Nothing)
                Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids))
            Loop
        End Function

        Public Function SelectAll(filter As SelectionFilter) As PromptSelectionResult
            Dim ids As List(Of ObjectId)
            Using tr = Db.TransactionManager.StartTransaction()
                ids = SpaceIds(tr, True)
                tr.Commit()
            End Using
            Return Result(Filtered(ids, filter, False))
        End Function

        ''' <summary>
        ''' The test works on geometry alone. Curves are sampled at 64 even steps plus their
        ''' vertices, and other entities are reduced to their extents box in plan. This stub
        ''' therefore finds entities whether or not they are visible in the current view, unlike
        ''' AutoCAD, which only selects what is shown on screen.
        ''' </summary>
        Public Function SelectCrossingPolygon(polygon As Point3dCollection, filter As SelectionFilter) As PromptSelectionResult
            Dim poly As New List(Of Point3d)
            For i = 0 To polygon.Count - 1
                poly.Add(polygon(i))
            Next
            Dim hits As New List(Of ObjectId)
            Using tr = Db.TransactionManager.StartTransaction()
                For Each id In SpaceIds(tr, False)
                    Dim ent = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                    If ent IsNot Nothing AndAlso CrossesPolygon(ent, poly) Then hits.Add(id)
                Next
                tr.Commit()
            End Using
            Return Result(Filtered(hits, filter, False))
        End Function

        Private Shared Function Result(ids As List(Of ObjectId)) As PromptSelectionResult
            If ids.Count = 0 Then Return New PromptSelectionResult(PromptStatus.None, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids))
        End Function

        Public Sub SetImpliedSelection(selectedObjects As ObjectId())
            ImpliedIds = If(selectedObjects, New ObjectId() {}).ToArray()
        End Sub

        ' The entities of the current space (or of every layout space), erased ones left out.
        Private Function SpaceIds(tr As Transaction, allSpaces As Boolean) As List(Of ObjectId)
            Dim spaces As New List(Of ObjectId)
            If allSpaces Then
                Dim bt = CType(tr.GetObject(Db.BlockTableId, OpenMode.ForRead), BlockTable)
                For Each btrId As ObjectId In bt
                    Dim btr = CType(tr.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)
                    If btr.IsLayout Then spaces.Add(btrId)
                Next
            Else
                spaces.Add(Db.CurrentSpaceId)
            End If
            Dim ids As New List(Of ObjectId)
            For Each spaceId In spaces
                Dim space = CType(tr.GetObject(spaceId, OpenMode.ForRead), BlockTableRecord)
                For Each id As ObjectId In space
                    If Not id.IsErased Then ids.Add(id)
                Next
            Next
            Return ids
        End Function

        Private Function Filtered(ids As IEnumerable(Of ObjectId), filter As SelectionFilter, skipLocked As Boolean) As List(Of ObjectId)
            Dim kept As New List(Of ObjectId)
            Dim locked = 0
            Using tr = Db.TransactionManager.StartTransaction()
                Dim msId = SymbolUtilityServices.GetBlockModelSpaceId(Db)
                For Each id In ids
                    If id.IsNull OrElse id.IsErased Then Continue For
                    Dim ent = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                    If ent Is Nothing Then Continue For
                    If filter IsNot Nothing AndAlso Not filter.Matches(ent, msId) Then Continue For
                    If skipLocked AndAlso OnLockedLayer(tr, ent) Then
                        locked += 1
                        Continue For
                    End If
                    kept.Add(id)
                Next
                tr.Commit()
            End Using
            If locked > 0 Then HostConsole.WriteLine(locked & " were on a locked layer.")
            Return kept
        End Function

        Private Shared Function OnLockedLayer(tr As Transaction, ent As Entity) As Boolean
            If ent.LayerId.IsNull Then Return False
            Dim layer = TryCast(tr.GetObject(ent.LayerId, OpenMode.ForRead), LayerTableRecord)
            Return layer IsNot Nothing AndAlso layer.IsLocked
        End Function

#End Region

#Region "Geometry of picks and snaps"

        Private Shared Function ExtentsCentre(ent As Entity) As Point3d
            Try
                Dim ext = ent.GeometricExtents
                Return New Point3d((ext.MinPoint.X + ext.MaxPoint.X) / 2, (ext.MinPoint.Y + ext.MaxPoint.Y) / 2, (ext.MinPoint.Z + ext.MaxPoint.Z) / 2)
            Catch ex As Exception
                Return Point3d.Origin
            End Try
        End Function

        ' A curve's nearest point to the given point; other entities keep the given point.
        Private Shared Function PickPoint(ent As Entity, near As Point3d) As Point3d
            Dim c = TryCast(ent, Curve)
            If c Is Nothing Then Return near
            Try
                Return c.GetClosestPointTo(near, False)
            Catch ex As Exception
                Return near
            End Try
        End Function

        Private Shared Function DistanceFrom(ent As Entity, p As Point3d) As Double
            Dim c = TryCast(ent, Curve)
            If c IsNot Nothing Then
                Try
                    Return c.GetClosestPointTo(p, False).DistanceTo(p)
                Catch ex As Exception
                    Return Double.MaxValue
                End Try
            End If
            Try
                Dim ext = ent.GeometricExtents
                If p.X >= ext.MinPoint.X AndAlso p.X <= ext.MaxPoint.X AndAlso p.Y >= ext.MinPoint.Y AndAlso p.Y <= ext.MaxPoint.Y Then Return 0
            Catch ex As Exception
            End Try
            Return Double.MaxValue
        End Function

        ' Object snap at a point: the nearest curve of the current space gives its end, middle, nearest or perpendicular point.
        Public Function Snap(snapMode As String, input As Point3d) As Point3d
            Dim mode = If(snapMode, "").Trim().TrimStart("_"c).ToUpperInvariant()
            Dim result = input
            Using tr = Db.TransactionManager.StartTransaction()
                Dim best As Curve = Nothing
                Dim bestDist = Double.MaxValue
                For Each id In SpaceIds(tr, False)
                    Dim c = TryCast(tr.GetObject(id, OpenMode.ForRead), Curve)
                    If c Is Nothing Then Continue For
                    Dim d = DistanceFrom(c, input)
                    If d < bestDist Then bestDist = d : best = c
                Next
                If best IsNot Nothing Then
                    ' Only the first three letters of the mode count, so "_endpoint" acts as END.
                    ' Any mode other than END, MID, NEA and PER leaves result at the input point,
                    ' unlike AutoCAD, which also resolves modes such as CEN or INT. The curve used
                    ' is the nearest one in the current space at any distance.
                    Select Case If(mode.Length >= 3, mode.Substring(0, 3), mode)
                        Case "END" : result = Nearest(VertexPoints(best), input)
                        Case "MID" : result = Nearest(MidPoints(best), input)
                        Case "NEA" : result = best.GetClosestPointTo(input, False)
                        Case "PER" : result = best.GetClosestPointTo(LastPointOr(input), False)
                    End Select
                End If
                tr.Commit()
            End Using
            Return result
        End Function

        Private Shared Function LastPointOr(p As Point3d) As Point3d
            Try
                Return CType(Core.Application.GetSystemVariable("LASTPOINT"), Point3d)
            Catch ex As Exception
                Return p
            End Try
        End Function

        Private Shared Function Nearest(points As List(Of Point3d), p As Point3d) As Point3d
            If points.Count = 0 Then Return p
            Return points.OrderBy(Function(q) q.DistanceTo(p)).First()
        End Function

        Private Shared Function IsVertexCurve(c As Curve) As Boolean
            Return TypeOf c Is Polyline OrElse TypeOf c Is Polyline2d OrElse TypeOf c Is Polyline3d
        End Function

        Private Shared Function VertexPoints(c As Curve) As List(Of Point3d)
            Dim pts As New List(Of Point3d) From {c.StartPoint, c.EndPoint}
            If IsVertexCurve(c) Then
                For k = CInt(Math.Ceiling(c.StartParam)) To CInt(Math.Floor(c.EndParam))
                    pts.Add(c.GetPointAtParameter(k))
                Next
            End If
            Return pts
        End Function

        Private Shared Function MidPoints(c As Curve) As List(Of Point3d)
            Dim pts As New List(Of Point3d)
            If IsVertexCurve(c) Then
                For k = CInt(Math.Ceiling(c.StartParam)) To CInt(Math.Floor(c.EndParam)) - 1
                    Dim d0 = c.GetDistanceAtParameter(k)
                    Dim d1 = c.GetDistanceAtParameter(k + 1)
                    pts.Add(c.GetPointAtDist((d0 + d1) / 2))
                Next
            Else
                pts.Add(c.GetPointAtDist(c.GetDistanceAtParameter(c.EndParam) / 2))
            End If
            Return pts
        End Function

        ' Crossing-polygon test in plan: a curve by points along it, other entities by their extents box.
        Private Shared Function CrossesPolygon(ent As Entity, poly As List(Of Point3d)) As Boolean
            If poly.Count < 3 Then Return False
            Dim path As New List(Of Point3d)
            Dim c = TryCast(ent, Curve)
            Try
                If c IsNot Nothing Then
                    Const steps = 64
                    Dim p0 = c.StartParam, p1 = c.EndParam
                    For k = 0 To steps
                        path.Add(c.GetPointAtParameter(p0 + (p1 - p0) * k / steps))
                    Next
                    If IsVertexCurve(c) Then
                        For k = CInt(Math.Ceiling(p0)) To CInt(Math.Floor(p1))
                            path.Add(c.GetPointAtParameter(k))
                        Next
                        path = path.OrderBy(Function(q) c.GetParameterAtPoint(q)).ToList()
                    End If
                Else
                    Dim ext = ent.GeometricExtents
                    Dim a = ext.MinPoint, b = ext.MaxPoint
                    path.AddRange({New Point3d(a.X, a.Y, 0), New Point3d(b.X, a.Y, 0), New Point3d(b.X, b.Y, 0), New Point3d(a.X, b.Y, 0), New Point3d(a.X, a.Y, 0)})
                    If poly.Any(Function(q) q.X >= a.X AndAlso q.X <= b.X AndAlso q.Y >= a.Y AndAlso q.Y <= b.Y) Then Return True
                End If
            Catch ex As Exception
                Return False
            End Try
            If path.Any(Function(q) InsidePolygon(q, poly)) Then Return True
            For i = 0 To path.Count - 2
                For j = 0 To poly.Count - 1
                    If SegmentsCross(path(i), path(i + 1), poly(j), poly((j + 1) Mod poly.Count)) Then Return True
                Next
            Next
            Return False
        End Function

        Private Shared Function InsidePolygon(p As Point3d, poly As List(Of Point3d)) As Boolean
            Dim inside = False
            Dim j = poly.Count - 1
            For i = 0 To poly.Count - 1
                If (poly(i).Y > p.Y) <> (poly(j).Y > p.Y) AndAlso
                    p.X < (poly(j).X - poly(i).X) * (p.Y - poly(i).Y) / (poly(j).Y - poly(i).Y) + poly(i).X Then inside = Not inside
                j = i
            Next
            Return inside
        End Function

        Private Shared Function SegmentsCross(a As Point3d, b As Point3d, c As Point3d, d As Point3d) As Boolean
            Dim d1 = Cross(c, d, a), d2 = Cross(c, d, b), d3 = Cross(a, b, c), d4 = Cross(a, b, d)
            If ((d1 > 0 AndAlso d2 < 0) OrElse (d1 < 0 AndAlso d2 > 0)) AndAlso ((d3 > 0 AndAlso d4 < 0) OrElse (d3 < 0 AndAlso d4 > 0)) Then Return True
            Return (d1 = 0 AndAlso OnSegment(c, d, a)) OrElse (d2 = 0 AndAlso OnSegment(c, d, b)) OrElse
                   (d3 = 0 AndAlso OnSegment(a, b, c)) OrElse (d4 = 0 AndAlso OnSegment(a, b, d))
        End Function

        Private Shared Function Cross(o As Point3d, a As Point3d, b As Point3d) As Double
            Return (a.X - o.X) * (b.Y - o.Y) - (a.Y - o.Y) * (b.X - o.X)
        End Function

        Private Shared Function OnSegment(a As Point3d, b As Point3d, p As Point3d) As Boolean
            Return p.X >= Math.Min(a.X, b.X) AndAlso p.X <= Math.Max(a.X, b.X) AndAlso p.Y >= Math.Min(a.Y, b.Y) AndAlso p.Y <= Math.Max(a.Y, b.Y)
        End Function

#End Region

    End Class

End Namespace
