''' <summary>
''' Answers the modal windows that an action opens, in order: each step is posted to the window's
''' message loop once the topmost window is of the step's type. A step still waiting after 30
''' seconds closes the open windows, and Run fails.
''' </summary>
Friend Class Dialogs
    Private ReadOnly _steps As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    Private ReadOnly _watch As New Stopwatch()
    Private WithEvents _timer As New Timer With {.Interval = 50}

    ''' <summary>
    ''' The texts of the message boxes that were answered.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)

    Public Sub Answer(Of T As Form)(ByVal answer As Action(Of T))
        _steps.Enqueue(New KeyValuePair(Of String, Action(Of Form))(GetType(T).Name, Sub(f) answer(CType(f, T))))
    End Sub

    Public Sub AnswerMessage(ByVal result As DialogResult)
        _steps.Enqueue(New KeyValuePair(Of String, Action(Of Form))("MessageBoxForm", Sub(f)
                                                                                          Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                                                                          f.DialogResult = result
                                                                                      End Sub))
    End Sub

    Public Sub Run(ByVal action As Action)
        _watch.Start()
        _timer.Start()
        Try
            action()
        Finally
            _timer.Stop()
        End Try
        Assert.True(_steps.Count = 0, "A window did not open: " & String.Join(", ", _steps.Select(Function(s) s.Key)))
    End Sub

    Private Sub NextStep() Handles _timer.Tick
        If _steps.Count = 0 Then Return
        Dim open As Form() = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToArray()
        If _watch.Elapsed.TotalSeconds > 30 Then
            For Each window As Form In open.Reverse()
                window.Close()
            Next
        ElseIf open.Length > 0 AndAlso open.Last().GetType().Name = _steps.Peek().Key Then
            Dim answer As Action(Of Form) = _steps.Dequeue().Value
            Dim window As Form = open.Last()
            window.BeginInvoke(New Action(Sub() answer(window)))
        End If
    End Sub
End Class
