' Drives a program's forms as a user would: each dialog it opens is read (title and texts) and answered.
' The updater's tests and the plug-in's tests share this file; each holds its own Main.
Partial Public Module Harness
    Public Seen As New List(Of String)
    ' every dialog answered; Mono keeps a closed form's window until it is disposed
    Public ReadOnly Shown As New HashSet(Of Form)
    Public Answer As Func(Of Form, Boolean)

    Private WithEvents Tick As Timer

    Public Sub Watch()
        Seen.Clear()
        If Tick Is Nothing Then Tick = New Timer With {.Interval = 20}
        Tick.Start()
    End Sub

    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    Private Ui As Threading.Thread

    ' runs act on the one thread that holds every form of the tests
    Public Sub OnUi(act As Action)
        Dim err As Exception = Nothing
        Dim done As New Threading.ManualResetEventSlim
        If Ui Is Nothing Then
            Ui = New Threading.Thread(Sub()
                                          For Each a In Work.GetConsumingEnumerable
                                              a()
                                          Next
                                      End Sub) With {.IsBackground = True}
            Ui.SetApartmentState(Threading.ApartmentState.STA)
            Ui.Start()
        End If
        Work.Add(Sub()
                     Try
                         act()
                     Catch ex As Exception
                         err = ex
                     End Try
                     done.Set()
                 End Sub)
        done.Wait()
        If err IsNot Nothing Then Throw New Exception(err.ToString)
    End Sub

    Private Sub Tick_Tick(sender As Object, e As EventArgs) Handles Tick.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If f.Modal AndAlso f.Visible Then
                Dim txt As String = f.Text & ": " & String.Join(" ", Texts(f))
                Console.WriteLine("[dialog] " & txt)
                Seen.Add(txt)
                Shown.Add(f)
                If Answer Is Nothing OrElse Not Answer(f) Then Press(f, "Cancel", "OK")
            End If
        Next
    End Sub

    Public Function Texts(c As Control) As IEnumerable(Of String)
        Dim msg = c.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim own As IEnumerable(Of String) = If(msg Is Nothing, {}, {CStr(msg.GetValue(c))})
        Return own.Concat(c.Controls.Cast(Of Control).SelectMany(Function(x) {x.Text}.Concat(Texts(x))))
    End Function

    Public Function Find(c As Control, pred As Func(Of Control, Boolean)) As Control
        For Each x As Control In c.Controls
            If pred(x) Then Return x
            Dim r As Control = Find(x, pred)
            If r IsNot Nothing Then Return r
        Next
        Return Nothing
    End Function

    Public Sub Press(f As Form, ParamArray names As String())
        For Each n In names
            Dim b = TryCast(Find(f, Function(x) TypeOf x Is Button AndAlso x.Text.Replace("&", "") = n), Button)
            If b IsNot Nothing Then b.PerformClick() : Return
        Next
        f.Close()
    End Sub
End Module
