Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' An area is a list of chip rectangles plus the actors on it. data(0) must be the outer bounds
''' of the whole area, because GetSize, Contains and CreateMaze all rely on it.
''' </summary>
Public Class Area
    ''' <summary>
    ''' Area data for drawing and hit-testing.
    ''' </summary>
    Public Structure AreaData
        Public Property Bounds() As Rectangle
            Get
                Return _bounds
            End Get
            Set(ByVal Value As Rectangle)
                _bounds = Value
            End Set
        End Property
        ''' <summary>
        ''' The boundary rectangle of the chip in the world coordinate.
        ''' </summary>
        Private _bounds As Rectangle

        Public Property ChipNumber() As Byte
            Get
                Return _chipNumber
            End Get
            Set(ByVal Value As Byte)
                _chipNumber = Value
            End Set
        End Property
        ''' <summary>
        ''' Chip number for determining the surface and passage. 
        ''' </summary>
        Private _chipNumber As Byte
    End Structure
    ''' <summary>
    ''' The data for drawing or determining passage.
    ''' </summary>
    Private data() As AreaData = New AreaData() {}
    ''' <summary>
    ''' Get the data for drawing.
    ''' </summary>
    Public Function GetData() As AreaData()
        ' AreaData is a structure, so the cloned array holds copies and edits by the caller do
        ' not reach the area.
        Return DirectCast(data.Clone(), AreaData())
    End Function

    ''' <summary>
    ''' The list of actors walking on the area.
    ''' </summary>
    Private actors As New ArrayList
    ''' <summary>
    ''' Add the new actor to the area.
    ''' </summary>
    Public Sub AddActor(ByVal newActor As Actor)
        actors.Add(newActor)
    End Sub
    ''' <summary>
    ''' Get the array of actors of the area.
    ''' </summary>
    Public Function GetActors() As Actor()
        ' The array is a snapshot of the list, but the Actor objects themselves are shared.
        Return DirectCast(actors.ToArray(GetType(Actor)), Actor())
    End Function
    ''' <summary>
    ''' Get the width and height of the area.
    ''' </summary>
    Public Function GetSize() As Size
        ' This throws IndexOutOfRangeException when no line of the area file matched, because
        ' data is then empty.
        Return (data(0).Bounds.Size)
    End Function

    Public Const ChipWidth As Integer = 32
    Public Const ChipHeight As Integer = 32
    ''' <summary>
    ''' Check whether the given bounds are in the area or not.
    ''' </summary>
    Public Function Contains(ByVal bounds As Rectangle) As Boolean
        Return data(0).Bounds.Contains(bounds)
    End Function

    ''' <summary>
    ''' Check whether any actor is blocking something or not.
    ''' </summary>
    ''' <returns>True when there is any actor doing something; Otherwise, false.</returns>
    Public Function IsAnyoneBusy() As Boolean
        For Each eachActor As Actor In Me.actors
            If eachActor.IsInterrupting() Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Check whether the bounds are passable or not.
    ''' </summary>
    ''' <param name="bounds">The bounds in the world coordinate.</param>
    ''' <param name="whoBlocked">The actor blocking the way.</param>
    ''' <returns>True when the bounds are passable; Otherwise, false.</returns>
    Public Function IsPassable(ByVal bounds As Rectangle, ByRef whoBlocked As Actor) As Boolean
        whoBlocked = Nothing

        For Each eachActor As Actor In actors
            ' Only actors with skin 128 or above block movement. Actors are checked before
            ' chips, so a blocking actor is reported even when a wall also overlaps.
            If eachActor.Skin < 128 Then
                Continue For
            End If
            If eachActor.Bounds.IntersectsWith(bounds) Then
                whoBlocked = eachActor
                Return False
            End If
        Next

        ' Chips are scanned from last to first, so later entries override earlier ones. The
        ' first chip that fully contains the bounds decides the result. A chip that only
        ' partly overlaps blocks when its number is &H80 or more; otherwise the scan goes on
        ' to earlier chips.
        For i As Integer = data.Length - 1 To 0 Step -1
            If data(i).Bounds.IntersectsWith(bounds) Then
                If data(i).Bounds.Contains(bounds) Then
                    If data(i).ChipNumber >= &H80 Then
                        Return False
                    Else
                        Return True
                    End If
                ElseIf data(i).ChipNumber >= &H80 Then
                    Return False
                End If
            End If
        Next

        ' Bounds that touch no chip are passable, even outside the area.
        Return True
    End Function
    ''' <summary>
    ''' Check any actor insides the given bounds.
    ''' </summary>
    ''' <param name="bounds">The bounds in the world coordinate.</param>
    ''' <param name="own">The actor who executes this method.</param>
    ''' <returns>The actor if there is; Otherwise, Nothing (null in C#).</returns>
    Public Function GetActor(ByVal own As Actor, ByVal bounds As Rectangle) As Actor
        ' Any actor counts here regardless of skin, except the caller. The first one in list
        ' order is returned.
        For Each eachActor As Actor In Me.actors
            If eachActor Is own Then
                Continue For
            End If
            If eachActor.Bounds.IntersectsWith(bounds) Then
                Return eachActor
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Convert the area coordinate to the world coordinate.
    ''' </summary>
    ''' <param name="location">The location in the area coordinate.</param>
    ''' <returns>The bounds in the world coodinate.</returns>
    ''' <remarks>
    ''' The returned bounds have zero size.
    ''' </remarks>
    Public Shared Function AreaCoordToWorldCoord( _
     ByVal location As Point) As Rectangle
        Return AreaCoordToWorldCoord(New Rectangle(location, New Size(0, 0)))
    End Function
    ''' <summary>
    ''' Convert the area coordinates to the world coordinates.
    ''' </summary>
    ''' <param name="bounds">The coordinates in the area coodinate.</param>
    ''' <returns>The coordinates in the world coodinate.</returns>
    Public Shared Function AreaCoordToWorldCoord( _
     ByVal bounds As Rectangle) As Rectangle
        ' Width and height are inclusive chip counts minus one. A zero-size input becomes one
        ' chip of 32x32, and a width of 2 becomes 3 chips (96).
        bounds.X *= ChipWidth
        bounds.Y *= ChipHeight
        bounds.Width = (bounds.Width + 1) * ChipWidth
        bounds.Height = (bounds.Height + 1) * ChipHeight
        Return bounds
    End Function
    ''' <summary>
    ''' Convert the world coordinate to the area coordinate.
    ''' </summary>
    ''' <param name="bounds">The coordinate in the world coodinate.</param>
    ''' <returns>The location in the area coodinate.</returns>
    Public Shared Function WorldCoordToAreaCoord( _
     ByVal bounds As Rectangle) As Point
        ' Integer division truncates toward zero, so -1 maps to 0 rather than -1. The size is
        ' dropped.
        bounds.X \= ChipWidth
        bounds.Y \= ChipHeight
        Return bounds.Location
    End Function

    ''' <summary>
    ''' The constructor of Area class.
    ''' </summary>
    Protected Sub New()
    End Sub
    ''' <summary>
    ''' Load the area data.
    ''' </summary>
    ''' <param name="filePath">The file path of the area data.</param>
    ''' <returns>The new instance of the area.</returns>
    Public Shared Function LoadData( _
     ByVal filePath As String) As Object
        Dim result As Area = Nothing
        Using dataStream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
            result = DirectCast(LoadData(dataStream), Area)
        End Using

        Dim actorFilePath As String = Path.Combine( _
         Path.Combine( _
         Path.GetDirectoryName(filePath), _
         Path.GetFileNameWithoutExtension(filePath)), _
         "Actors.ini")
        result.actors.AddRange(DirectCast(Actor.LoadData(actorFilePath), Actor()))

        Return result
    End Function
    Private Shared Function LoadData(ByVal theStream As Stream) As Object
        Dim result As New Area
        Dim buf As New ArrayList
        Using rd As New StreamReader(theStream, Util.GetINIStreamEncoding)
            Dim line As String = rd.ReadLine
            Do While Not line Is Nothing
                line = Regex.Replace(line, "\s", "")
                Dim m As Match = Regex.Match(line, _
                 "\((\d+),(\d+)\)-\((\d+),(\d+)\),(\d+)")
                If m.Success Then
                    Dim x1 As Integer = Integer.Parse(m.Groups(1).Value.Trim)
                    Dim y1 As Integer = Integer.Parse(m.Groups(2).Value.Trim)
                    Dim x2 As Integer = Integer.Parse(m.Groups(3).Value.Trim)
                    Dim y2 As Integer = Integer.Parse(m.Groups(4).Value.Trim)
                    Dim bounds As Rectangle = AreaCoordToWorldCoord( _
                     Rectangle.FromLTRB(Math.Min(x1, x2), Math.Min(y1, y2), _
                      Math.Max(x1, x2), Math.Max(y1, y2)))
                    ' Byte.Parse throws OverflowException for chip numbers above 255.
                    Dim chipNumber As Byte = Byte.Parse(m.Groups(5).Value.Trim)
                    Dim newArea As New AreaData
                    With newArea
                        .Bounds = bounds
                        .ChipNumber = chipNumber
                    End With
                    buf.Add(newArea)
                End If
                line = rd.ReadLine()
            Loop
            ' File order is kept: the first matching line becomes data(0), the outer bounds,
            ' and later lines draw over earlier ones.
            result.data = DirectCast(buf.ToArray(GetType(AreaData)), AreaData())
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Get whether the area is a maze or not.
    ''' </summary>
    Public ReadOnly Property IsMaze() As Boolean
        Get
            Return _isMaze
        End Get
    End Property
    ''' <summary>
    ''' Flag for the maze property. (default=false)
    ''' </summary>
    Private _isMaze As Boolean = False

    ''' <summary>
    ''' Create the new maze area randomly.
    ''' </summary>
    ''' <param name="basement">the floor number of basement</param>
    ''' <param name="startLocation">the starting location of downstair or upstair</param>
    ''' <param name="down">the flag for the destination of the user after transition</param>
    ''' <returns>the new instance of the maze area</returns>
    Public Shared Function CreateMaze(ByVal basement As Integer, _
     ByRef startLocation As Point, ByVal down As Boolean) As Area
        ' Load data file and compute the width and height of it. (in unit of chip)
        Dim maze As Area = DirectCast( _
         LoadData(Path.Combine("Dungeons", _
         String.Format("{0:00}.ini", basement))), Area)
        ' The size is converted to chips. For example, outer bounds of 640x480 give 20x15.
        Dim mazeSize As Size = maze.data(0).Bounds.Size
        mazeSize.Width \= ChipWidth
        mazeSize.Height \= ChipHeight
        Dim newData As New ArrayList
        ' Clone the outer bounds.
        newData.Add(maze.data(0))

        ' Pillar is a pivot of the row of blocks.
        ' Below chipData is the block within each row.
        ' All walls have the width of one chip.
        Dim chipData As New AreaData
        ' Chip 1 is below &H80, so IsPassable treats every strip laid below as passable.
        chipData.ChipNumber = 1

        Dim r As New Random
        ' The x and y coordinates of area are in chip-coordintate.
        Dim sx As Integer = r.Next(mazeSize.Width)
        Dim sy As Integer = r.Next(mazeSize.Height)
        ' The stair keeps the walk's first point. The walk runs (W+H)\2\2 times; for 20x15
        ' that is 8 times, adding 16 strips.
        Dim stairLocation As New Point(sx, sy)

        ' Create several walls in random location.
        For i As Integer = 1 To (mazeSize.Width + mazeSize.Height) \ 2 \ 2
            ' Create horizontal wall.
            Dim x2 As Integer = sx
            ' The new x must differ from the current one, so the maze needs at least two chips
            ' in each direction or this loop never ends.
            Do While x2 = sx
                x2 = r.Next(mazeSize.Width)
            Loop
            ' Each strip joins the walk's current point to the next. Together the strips form
            ' one connected path from stairLocation to the final (sx, sy).
            chipData.Bounds = AreaCoordToWorldCoord( _
             Rectangle.FromLTRB(Math.Min(sx, x2), sy, Math.Max(sx, x2), sy))
            newData.Add(chipData)
            sx = x2

            ' Create vertical wall.
            Dim y2 As Integer = sy
            Do While y2 = sy
                y2 = r.Next(mazeSize.Height)
            Loop
            chipData.Bounds = AreaCoordToWorldCoord( _
             Rectangle.FromLTRB(sx, Math.Min(sy, y2), sx, Math.Max(sy, y2)))
            newData.Add(chipData)
            sy = y2
        Next

        ' Only the outer bounds and the random strips remain. Chips read from the file after
        ' the first line are dropped.
        maze.data = DirectCast(newData.ToArray(GetType(AreaData)), AreaData())
        ' Actors.ini for the dungeon must define at least three actors. Actor 0 marks the path
        ' start, actor 1 the path end, and actor 2 the top-left of the last horizontal strip.
        DirectCast(maze.actors(0), Actor).Bounds = AreaCoordToWorldCoord(stairLocation)
        DirectCast(maze.actors(1), Actor).Bounds = AreaCoordToWorldCoord(New Point(sx, sy))
        DirectCast(maze.actors(2), Actor).Bounds = New Rectangle( _
         DirectCast(newData(newData.Count - 2), AreaData).Bounds.Location, _
         New Size(ChipWidth, ChipHeight))

        ' Going down starts at the path start; otherwise the player starts at the path end.
        If down Then
            startLocation = stairLocation
        Else
            startLocation = New Point(sx, sy)
        End If
        maze._isMaze = True
        Return maze
    End Function

End Class
