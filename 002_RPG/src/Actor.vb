Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' An actor is a tagged sprite placed on an area. Its Bounds are in world coordinates (pixels),
''' and its behaviour comes from an action script run by an ActionRunner.
''' </summary>
Public Class Actor
    Public Event Moved As MovedEventHandler
    Protected Overridable Sub OnMoved(ByVal e As ActorMovedEventArgs)
        RaiseEvent Moved(Me, e)
    End Sub
    Delegate Sub MovedEventHandler(ByVal sender As Object, ByVal e As ActorMovedEventArgs)

    ''' <summary>
    ''' Get the actor's Tag name which is a key to get data of actor.
    ''' </summary>
    Public ReadOnly Property Tag() As String
        Get
            Return _tag
        End Get
    End Property
    Private _tag As String = ""

    ''' <summary>
    ''' Get or set actor's skin.
    ''' </summary>
    Public Property Skin() As Integer
        Get
            Return _skin
        End Get
        Set(ByVal Value As Integer)
            _skin = Value
        End Set
    End Property
    ''' <summary>
    ''' The actor's skin image, 32x32 unit.
    ''' </summary>
    Private _skin As Integer = 0

    ''' <summary>
    ''' Get skin's boundary of the actor.
    ''' </summary>
    Public Overridable Function GetSkinBounds() As Rectangle
        ' The skin sheet holds 16 cells of 32x32 per row. For example, skin 35 is column 3,
        ' row 2, giving (96, 64, 32, 32).
        Return New Rectangle( _
         (_skin Mod 16) * 32, _
         (_skin \ 16) * 32, _
         32, 32)
    End Function

    ''' <summary>
    ''' Get or set actor's location and size in the world coordinate.
    ''' Use this property to get the boundary instead of directly accessing _bounds.
    ''' </summary>
    Public Property Bounds() As Rectangle
        Get
            Return _bounds
        End Get
        Set(ByVal Value As Rectangle)
            _bounds = Value
        End Set
    End Property
    ''' <summary>
    ''' The actor's location and size in the world coordinate.
    ''' </summary>
    Private _bounds As Rectangle = Rectangle.Empty

    ''' <summary>
    ''' Move the specified distance from the current location.
    ''' </summary>
    Public Sub Move(ByVal x As Integer, ByVal y As Integer)
        Move(New Point(x, y))
    End Sub
    ''' <summary>
    ''' Move the specified distance from the current location.
    ''' </summary>
    Public Sub Move(ByVal pos As Point)
        ' A zero offset returns here, so no Moved event is raised for it.
        If pos.IsEmpty Then Return
        ' Rectangle is a value type, so the old bounds must be copied before Offset changes
        ' the field in place. Offset is applied to the field rather than the property because
        ' the property getter returns a copy.
        Dim oldBounds As Rectangle = _bounds
        _bounds.Offset(pos)
        OnMoved(New ActorMovedEventArgs(oldBounds, _bounds))
    End Sub

    ''' <summary>
    ''' Get or set the facing direction of the actor.
    ''' </summary>
    Public Property Direction() As Direction
        Get
            Return _direction
        End Get
        Set(ByVal Value As Direction)
            _direction = Value
        End Set
    End Property
    ''' <summary>
    ''' The facing direction of the actor.
    ''' </summary>
    Private _direction As Direction = Direction.Down

    ''' <summary>
    ''' Get or set the actor's "Walking" frame.
    ''' Zero means standing still and positive value means it is walking.
    ''' </summary>
    Public Property Frames() As Integer
        Get
            Return _frames
        End Get
        Set(ByVal Value As Integer)
            _frames = Value
        End Set
    End Property
    ''' <summary>
    ''' The actor's "Walking" frame.
    ''' Zero means standing still and positive value means it is walking.
    ''' </summary>
    Private _frames As Integer = 0

    ''' <summary>
    ''' Check whether the actor is walking.
    ''' </summary>
    Public Function IsWalking() As Boolean
        ' Any nonzero frame counts as walking, negative values included.
        Return _frames <> 0
    End Function

    ''' <summary>
    ''' Actor's runner which process queue of actions.
    ''' </summary>
    Private runner As New ActionRunner(Me, New Action() {})

    ''' <summary>
    ''' Script runner for instant activity.
    ''' </summary>
    Private instantRunner As New Queue

    ''' <summary>
    ''' Check whether the actor is blocking another activity.
    ''' </summary>
    Public Function IsInterrupting() As Boolean
        Return runner.IsInterrupting()
    End Function
    ''' <summary>
    ''' Interrupt the activity.
    ''' </summary>
    ''' <param name="whatOn">The type of action for interrupting.</param>
    ''' <param name="callback">The method to be performed after the interruption.</param>
    ''' <returns>Succeeded or failed in interruption.</returns>
    Public Function Interrupt( _
     ByVal whatOn As Action.Interrupting, _
     ByVal callback As MethodInvoker) As Boolean
        Return runner.Interrupt(whatOn, callback)
    End Function

    ''' <summary>
    ''' Proceed the Actor's activity.
    ''' </summary>
    Public Sub Proceed()
        ' Instant actions take priority: the script runner does not advance while any are
        ' queued. Only the head of the queue runs, and it is dequeued once its DoAction
        ' returns False, so queued actions run one after another in order.
        If instantRunner.Count > 0 Then
            If DirectCast(instantRunner.Peek, ActionRunner).DoAction = False Then
                instantRunner.Dequeue()
            End If
        Else
            runner.DoAction()
        End If
    End Sub

    ''' <summary>
    ''' Add the instant action.
    ''' </summary>
    Public Sub AddInstantAction(ByVal commandLine As String)
        ' Each command line gets its own single-action runner, so each one finishes before the
        ' next is started.
        instantRunner.Enqueue(New ActionRunner(Me, New Action() {Action.Parse(commandLine)}))
    End Sub
    ''' <summary>
    ''' Clear all instant actions.
    ''' </summary>
    Public Sub ClearInstantActions()
        instantRunner.Clear()
    End Sub
    ''' <summary>
    ''' Check whether the actor has any instant action.
    ''' </summary>
    Public Function HasInstantAction() As Boolean
        Return instantRunner.Count > 0
    End Function

    ''' <summary>
    ''' Parse an action script.
    ''' </summary>
    ''' <param name="filePath">The file path of the script.</param>
    Public Sub ParseScript(ByVal filePath As String)
        Using theStream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
            ParseScript(theStream)
        End Using
    End Sub
    ''' <summary>
    ''' Parse an action script.
    ''' </summary>
    ''' <param name="theStream">Data stream of the script file.</param>
    Public Sub ParseScript(ByVal theStream As Stream)
        Dim buf As New ArrayList
        Using rd As New StreamReader(theStream, Util.GetINIStreamEncoding)
            Dim line As String = rd.ReadLine()
            Do While Not line Is Nothing
                ' Every line goes to Action.Parse, including blank lines and lines starting
                ' with '#'. No filtering is done here.
                buf.Add(Action.Parse(line))
                line = rd.ReadLine()
            Loop
        End Using
        ' The runner is replaced only after the whole stream has been read. If reading or
        ' parsing throws, the previous script stays. On success, the progress of the old
        ' script is lost.
        runner = New ActionRunner(Me, DirectCast(buf.ToArray(GetType(Action)), Action()))
    End Sub

    ''' <summary>
    ''' The constructor for Actor class.
    ''' </summary>
    Protected Sub New(ByVal tagName As String)
        _tag = tagName
    End Sub
    ''' <summary>
    ''' Load the actor data.
    ''' </summary>
    ''' <returns>The array of Actors.</returns>
    Public Shared Function LoadData(ByVal filePath As String) _
     As Object
        Dim actors() As Actor = Nothing
        Using data As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
            actors = DirectCast(LoadData(data), Actor())
        End Using

        Dim baseDir As String = Path.GetDirectoryName(filePath)
        ' Each actor's script must exist as "<Tag>.ini" in the same directory as the data
        ' file. FileMode.Open throws if it is missing, and the whole load fails.
        For Each eachActor As Actor In actors
            eachActor.ParseScript(Path.Combine(baseDir, eachActor.Tag + ".ini"))
        Next

        Return actors
    End Function
    Private Shared Function LoadData(ByVal theStream As Stream) _
     As Object
        Dim buf As New ArrayList
        Using rd As New StreamReader(theStream, Util.GetINIStreamEncoding)
            Dim line As String = rd.ReadLine()
            Do While Not line Is Nothing
                ' All whitespace is removed before matching, so "( 1 , 2 )" is accepted and a
                ' tag can never contain spaces.
                line = Regex.Replace(line, "\s", "")
                If line.StartsWith("#") = False Then
                    ' Line format is tag,skin,(x1,y1)-(x2,y2) in chip units. Lines that do not
                    ' match are ignored. \d+ allows no negative values, and a very long digit
                    ' string overflows Integer.Parse.
                    Dim m As Match = Regex.Match(line, _
                     "(\w+),(\d+),\((\d+),(\d+)\)-\((\d+),(\d+)\)")
                    If m.Success Then
                        Dim skinNumber As Integer = Integer.Parse(m.Groups(2).Value)
                        Dim x1 As Integer = Integer.Parse(m.Groups(3).Value.Trim())
                        Dim y1 As Integer = Integer.Parse(m.Groups(4).Value.Trim())
                        Dim x2 As Integer = Integer.Parse(m.Groups(5).Value.Trim())
                        Dim y2 As Integer = Integer.Parse(m.Groups(6).Value.Trim())
                        ' Corners may be given in any order. Both are inclusive, so
                        ' (2,3)-(4,3) becomes X=64, Y=96, 96x32.
                        Dim actorBounds As Rectangle = Area.AreaCoordToWorldCoord(Rectangle.FromLTRB( _
                         Math.Min(x1, x2), Math.Min(y1, y2), _
                         Math.Max(x1, x2), Math.Max(y1, y2)))
                        Dim a As New Actor(m.Groups(1).Value)
                        With a
                            ._skin = skinNumber
                            ._bounds = actorBounds
                        End With
                        buf.Add(a)
                    End If
                End If
                line = rd.ReadLine()
            Loop
        End Using
        Return DirectCast(buf.ToArray(GetType(Actor)), Actor())
    End Function
End Class
