Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays the game as Startup does, on the data beside the build in the working directory. Its
''' timer runs inside the game's own message loop: every tick it answers the open message boxes
''' with the next of Answers (Yes once they run out) and the name box with "Tester", clicks the
''' LevelUp button that starts with Raise, presses the next of Presses while a fight asks for
''' input, notes each fight's enemy, its LP and the music as it starts, and runs the current step of the
''' scenario; a step that returns False is tried again on the next tick. When all steps are done
''' the game window is closed, as a player would.
''' </summary>
Friend Module Game
    Public Answers As New Queue(Of String)
    Public Presses As New Queue(Of Keys)
    Public Raise As String = "Strength"
    Public Shown As New List(Of String)
    Public FightStarts As New List(Of String)
    Public LastEnemy As Enemy = Nothing
    Private lastFight As FightManager = Nothing

    Private Class FailureListener
        Inherits TraceListener
        Public Failure As String = Nothing
        Public Overrides Sub Fail(ByVal message As String)
            Failure = message
        End Sub
        Public Overrides Sub Write(ByVal message As String)
        End Sub
        Public Overrides Sub WriteLine(ByVal message As String)
        End Sub
    End Class

    Public Sub Play(ByVal continued As Boolean, ByVal ParamArray steps() As Func(Of Boolean))
        Dim index As Integer = 0
        Dim busy As Boolean = False
        Dim failure As Exception = Nothing
        Dim listener As New FailureListener()
        Shown.Clear()
        FightStarts.Clear()
        Trace.Listeners.Add(listener)
        Dim deadline As DateTime = DateTime.Now.AddMinutes(2)
        ' Under Mono a timer does not tick while its handler runs, so the answers have a timer of their own.
        Dim answerer As New Timer With {.Interval = 100}
        AddHandler answerer.Tick, AddressOf Answer
        Dim driver As New Timer With {.Interval = 100}
        AddHandler driver.Tick,
            Sub()
                Try
                    Dim current As Instances = Instances.Current
                    If busy OrElse current Is Nothing OrElse current.Form Is Nothing Then Return
                    If DateTime.Now > deadline Then Throw New TimeoutException("Step " & index & " never finished.")
                    busy = True
                    If index < steps.Length AndAlso steps(index)() Then index += 1
                    If index = steps.Length Then current.Form.Close()
                Catch ex As Exception
                    If failure Is Nothing Then failure = ex
                    If Instances.Current IsNot Nothing Then Instances.Current.Form.Close()
                Finally
                    busy = False
                End Try
            End Sub
        answerer.Start()
        driver.Start()
        Try
            Instances.Fire(continued)
        Finally
            answerer.Dispose()
            driver.Dispose()
            Trace.Listeners.Remove(listener)
        End Try
        Assert.Null(listener.Failure)
        If failure Is Nothing Then Assert.Equal(steps.Length, index)
        If failure IsNot Nothing AndAlso Not TypeOf failure Is ApplicationException Then Throw New Exception("The scenario failed.", failure)
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In New ArrayList(Application.OpenForms)
            If f.GetType().Name = "MessageBoxForm" Then
                Shown.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                Dim wanted As String = If(Answers.Count > 0, Answers.Peek(), "Yes")
                Dim clicked As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = wanted)
                If clicked Is Nothing Then
                    clicked = CType(f.Controls(0), Button)
                ElseIf Answers.Count > 0 Then
                    Answers.Dequeue()
                End If
                clicked.PerformClick()
            ElseIf f.Text = "New Game" Then
                f.Controls.OfType(Of TextBox)().First().Text = "Tester"
                f.AcceptButton.PerformClick()
            ElseIf TypeOf f Is LevelUp Then
                f.Controls.OfType(Of Button)().First(Function(b) b.Text.StartsWith(Raise)).PerformClick()
            End If
        Next
        Dim current As Instances = Instances.Current
        If current Is Nothing OrElse Not current.IsFighting Then Return
        If current.Fight IsNot lastFight Then
            lastFight = current.Fight
            LastEnemy = current.Fight.Enemy
            FightStarts.Add(current.Fight.Enemy.LP & " " & current.Audio.CurrentMusicName)
        End If
        If current.Fight.BigMsg <> "" AndAlso Presses.Count > 0 Then Post(Presses.Dequeue())
    End Sub

    ''' <summary>
    ''' Posts a key press to the game window, so that it arrives from the message loop as a real one
    ''' does. A posted call's exception goes no further, so a handler's is reported as Fire reports
    ''' a real key's.
    ''' </summary>
    Public Sub Post(ByVal key As Keys)
        Dim form As Form = Instances.Current.Form
        Dim press As New KeyEventArgs(key)
        form.BeginInvoke(New MethodInvoker(
            Sub()
                Try
                    GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, New Object() {press})
                Catch ex As TargetInvocationException
                    Trace.Fail(ex.InnerException.ToString())
                End Try
            End Sub))
    End Sub

    ''' <summary>
    ''' The actor of the current area with the given tag.
    ''' </summary>
    Public Function Actor(ByVal tag As String) As Actor
        Return Instances.Current.CurrentArea.GetActors().First(Function(a) a.Tag = tag)
    End Function

    ''' <summary>
    ''' A step that queues the hero's walking commands, done once the hero stands still again.
    ''' </summary>
    Public Function Walk(ByVal ParamArray commands() As String) As Func(Of Boolean)
        Dim started As Boolean = False
        Return Function()
                   Dim hero As Hero = Instances.Current.Hero
                   If Not started Then
                       For Each command As String In commands
                           hero.AddInstantAction("10 " & command)
                       Next
                       started = True
                   End If
                   Return Not hero.HasInstantAction() AndAlso Not Instances.Current.CurrentArea.IsAnyoneBusy()
               End Function
    End Function

    ''' <summary>
    ''' A step that interrupts the actor of the current area with the given tag, done once the
    ''' actor has set up its handler and takes the interruption.
    ''' </summary>
    Public Function Interrupt(ByVal tag As String, ByVal whatOn As Action.Interrupting) As Func(Of Boolean)
        Return Function() Actor(tag).Interrupt(whatOn, Nothing)
    End Function

    ''' <summary>
    ''' A step that runs once.
    ''' </summary>
    Public Function Does(ByVal work As MethodInvoker) As Func(Of Boolean)
        Return Function()
                   work()
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step that waits until no actor runs a handler any more.
    ''' </summary>
    Public Function Settled() As Boolean
        Return Not Instances.Current.CurrentArea.IsAnyoneBusy()
    End Function
End Module
