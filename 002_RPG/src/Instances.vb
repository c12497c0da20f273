' Keeps the game's single shared set of runtime objects (renderer, audio player, game info, hero,
' current area, item and boss tables, keyboard) and drives play from start to shutdown. Fire
' builds the one instance through the private constructor, which loads every config file, hooks
' the hero's Moved event to Hero_Moved and opens the window; for a continued game, LoadData then
' overwrites that state from the saved files. DoMainLoop turns key presses into hero actions,
' advances every actor and repaints, padding each frame through Wait. Closing the window sets
' breaking, Wait then throws through ExitGame, and Fire's Catch and Finally turn that into a quiet
' exit that disposes the instance.
Imports System.Collections
Imports Util = GameLib.Util

Public NotInheritable Class Instances
    Implements IDisposable

    '*** 全体関係インスタンス (AudioPlayer や SceneRenderer, KeyboardDevice など) Begin ***

    '重要度: [軽 描画関係]
    Private _renderer As SceneRenderer = Nothing

    Public ReadOnly Property Renderer() As SceneRenderer
        Get
            Return _renderer
        End Get
    End Property

    '重要度: [軽 BGM/SE再生関係]
    Private _audio As AudioPlayer = Nothing

    Public ReadOnly Property Audio() As AudioPlayer
        Get
            Return _audio
        End Get
    End Property

    '重要度: [軽 戦闘管理関係]
    Private _fightManager As FightManager = Nothing

    Public ReadOnly Property Fight() As FightManager
        Get
            Return _fightManager
        End Get
    End Property

    '重要度: [軽 ゲームデータ関係]
    Private _gameInfo As GameInfo = Nothing

    Public ReadOnly Property GameInfo() As GameInfo
        Get
            Return _gameInfo
        End Get
    End Property

    '重要度: [中? ゲームデータ関係]
    Private _hero As Hero = Nothing

    Public ReadOnly Property Hero() As Hero
        Get
            Return _hero
        End Get
    End Property

    '重要度: [軽? ゲームデータ関係]
    Private _currentArea As Area = Nothing

    Public ReadOnly Property CurrentArea() As Area
        Get
            Return _currentArea
        End Get
    End Property

    ''' <summary>
    ''' Items from all five item files, keyed by Tag. Hashtable.Add throws on a tag repeated in any
    ''' of those files, which aborts construction.
    ''' </summary>
    Private _items As New Hashtable()

    ''' <summary>
    ''' Returns Nothing for an unknown tag. The object returned is the table's own entry, not a
    ''' clone.
    ''' </summary>
    Public Function GetItem(ByVal tagName As String) As Item
        Return _items(tagName)
    End Function

    ''' <summary>
    ''' Boss templates keyed by Tag; DoFight(String) clones from here so that each fight gets its
    ''' own copy.
    ''' </summary>
    Private _bosses As New Hashtable()

    ''' <summary>
    ''' Attached to the window at the end of the constructor and polled once per frame by
    ''' DoMainLoop.
    ''' </summary>
    Private _keyboard As New GameLib.KeyboardDevice()

    '*** 全体関係インスタンス (AudioPlayer や SceneRenderer, KeyboardDevice など) End ***

    'Instances のクラスインスタンス (シングルトンパターン) Begin

    Private Shared _current As Instances = Nothing

    ''' <summary>
    ''' Set only inside Fire and cleared in its Finally, so it is Nothing before and after a game.
    ''' </summary>
    Public Shared ReadOnly Property Current() As Instances
        Get
            Return _current
        End Get
    End Property

    'Instances のクラスインスタンス (シングルトンパターン) End

    Private Sub Hero_Moved(ByVal sender As Object, ByVal e As ActorMovedEventArgs)
        ' Records whether any actor accepted an Enter interrupt on this step; if one did, the
        ' random maze fight is skipped for that step.
        Dim actionInterrupted As Boolean = False

        '自分の位置をアップデート
        Me.GameInfo.Location = Area.WorldCoordToAreaCoord(Me.Hero.Bounds)

        'エリア内のすべてのアクターをチェック
        For Each theActor As Actor In CurrentArea.GetActors()
            With theActor
                ' Only actors that partly overlapped the hero's old bounds without containing them
                ' are checked, meaning the hero was straddling their edge. Fully inside now sends
                ' Enter, and no longer touching sends Leave.
                If Not .Bounds.Contains(e.PreviousBounds) AndAlso .Bounds.IntersectsWith(e.PreviousBounds) Then
                    If .Bounds.Contains(e.CurrentBounds) Then
                        '入っての処理
                        If .Interrupt(Action.Interrupting.Enter, Nothing) Then
                            actionInterrupted = True
                        End If
                    ElseIf Not .Bounds.IntersectsWith(e.CurrentBounds) Then
                        ' The Leave result is ignored, so leaving an actor never stops a fight.
                        .Interrupt(Action.Interrupting.Leave, Nothing)
                    End If
                End If
            End With
        Next theActor

        ' The fight counter advances only when the hero's top-left corner lands exactly on a chip
        ' corner, so one chip of movement counts once however many steps it took.
        If e.CurrentBounds.X Mod Area.ChipWidth = 0 AndAlso e.CurrentBounds.Y Mod Area.ChipHeight = 0 Then
            '位置がちょうど枠内なら
            If Form IsNot Nothing Then
            End If

            If Not actionInterrupted AndAlso CurrentArea.IsMaze() Then
                '迷路戦闘開始 Begin
                Static generator As Random = New Random()
                ' Static locals in an instance method belong to this instance, so a new game
                ' restarts the counter and threshold.
                Static fightBorder As Integer = 20
                Static fightCount As Integer = 0

                ' The first maze fight comes on the 20th aligned step. After each fight the
                ' threshold is redrawn from 15 to 24, because the upper bound of Random.Next is
                ' exclusive, and the enemy index is drawn from 0 to 7.
                fightCount += 1
                If fightCount = fightBorder Then
                    DoFight(New Enemy(generator.Next(0, 8)))

                    fightBorder = generator.Next(15, 25)
                    fightCount = 0
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the default state from the constructor with the saved files. Game info is read
    ''' first because the hero's position and the area file name come from it. The handler is
    ''' removed from the old hero so that only the new hero raises moves. Any exception gives False,
    ''' and Fire then logs the failure and returns.
    ''' </summary>
    Private Function LoadData() As Boolean
        Try
            _gameInfo = CType(GameInfo.LoadData("SavedGameInfo.ini"), GameInfo)
            If _hero IsNot Nothing Then RemoveHandler _hero.Moved, AddressOf Me.Hero_Moved
            _hero = CType(Hero.LoadData("SavedHero.ini"), Hero)
            AddHandler _hero.Moved, AddressOf Me.Hero_Moved
            _hero.Bounds = Area.AreaCoordToWorldCoord(_gameInfo.Location)
            _currentArea = CType(Area.LoadData(_gameInfo.AreaName + ".ini"), Area)
            _currentArea.AddActor(_hero)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes only game info and hero; the area is rebuilt on load from the saved AreaName and
    ''' location. Returns False on any exception instead of throwing.
    ''' </summary>
    Public Function SaveData() As Boolean
        Try
            Me.GameInfo.SaveData("SavedGameInfo.ini")
            Me.Hero.SaveData("SavedHero.ini")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Order matters here: the item and boss tables are filled first, then the hero is created,
    ''' placed and added to the area before the Moved handler is attached. If any step fails,
    ''' whatever was already created is disposed and the exception is rethrown to Fire.
    ''' </summary>
    Private Sub New()
        'すべてのインスタンスを作成
        Try
            _renderer = New SceneRenderer()
            _audio = New AudioPlayer()
            _audio.LoadBGMConfig("BGM.ini")
            _gameInfo = CType(GameInfo.LoadData("GameInfo.ini"), GameInfo)

            Dim healer() As LPHealer = CType(LPHealer.LoadData("LPHealer.ini"), LPHealer())
            Dim bombs() As Bomb = CType(Bomb.LoadData("Bomb.ini"), Bomb())
            Dim mappers() As Mapper = CType(Mapper.LoadData("Mapper.ini"), Mapper())
            Dim weapons() As Weapon = CType(Weapon.LoadData("Weapon.ini"), Weapon())
            ' Loads every weapon's technique motions now, so that items in the table are complete.
            For Each theWeapon As Weapon In weapons
                theWeapon.LoadTechMotions()
            Next theWeapon
            Dim guards() As Guard = CType(Guard.LoadData("Guard.ini"), Guard())

            Dim allItems As New ArrayList()
            allItems.AddRange(healer)
            allItems.AddRange(bombs)
            allItems.AddRange(mappers)
            allItems.AddRange(weapons)
            allItems.AddRange(guards)

            ' The typed ToArray throws if any loaded object is not an Item.
            For Each theItem As Item In allItems.ToArray(GetType(Item))
                _items.Add(theItem.Tag, theItem)
            Next

            allItems = Nothing

            Dim bosses() As Boss = CType(Boss.LoadData("Boss.ini"), Boss())

            For Each theBoss As Boss In bosses
                _bosses.Add(theBoss.Tag, theBoss)
            Next

            _hero = CType(Hero.LoadData("Hero.ini"), Hero)

            _hero.Bounds = Area.AreaCoordToWorldCoord(_gameInfo.Location)
            _currentArea = CType(Area.LoadData(_gameInfo.AreaName + ".ini"), Area)
            _currentArea.AddActor(_hero)
            AddHandler _hero.Moved, AddressOf Me.Hero_Moved

            'ウィンドウの生成
            mainScreen = New RPGMainForm()
            With mainScreen
                .Text = Application.ProductName
                .MaximizeBox = False
                .FormBorderStyle = FormBorderStyle.FixedSingle
                ' Fixed 640x480 client area; the window cannot be resized or maximized.
                .ClientSize = New Size(640, 480)
                .StartPosition = FormStartPosition.CenterScreen
                .Show()
                .Activate()
            End With

            ' The renderer and keyboard are bound only after Show, once the window exists on
            ' screen.
            _audio.Play("Town")
            _renderer.SetTargetWindow(mainScreen)
            _keyboard.SetInputTarget(mainScreen)
        Catch ex As Exception
            Dispose(True)
            Throw
        End Try
    End Sub

    Private Class RPGMainForm
        Inherits Form

        ''' <summary>
        ''' Cancels the close and only raises the flag. The window stays alive until the next Wait
        ''' throws through ExitGame, and Fire's Finally then disposes it.
        ''' </summary>
        Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
            MyBase.OnClosing(e)

            'Break MainLoop & Exit Program
            Current.breaking = True
            e.Cancel = True
        End Sub

        ''' <summary>
        ''' Base painting is skipped; the renderer redraws the whole screen. The check skips
        ''' repainting after the renderer has been disposed.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            Dim renderer As SceneRenderer = Current.Renderer
            If renderer IsNot Nothing AndAlso Not renderer.IsDisposed Then
                renderer.RefreshScreen()
            End If
        End Sub
    End Class

    Private disposed As Boolean = False

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return Me.disposed
        End Get
    End Property

    ''' <summary>
    ''' Unhooks the hero and disposes the audio player, renderer and window, setting each field to
    ''' Nothing. A second call does nothing because of the IsDisposed check.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.IsDisposed Then
            If disposing Then
                If _hero IsNot Nothing Then RemoveHandler _hero.Moved, AddressOf Me.Hero_Moved
                If _audio IsNot Nothing Then _audio.Dispose() : _audio = Nothing
                If _renderer IsNot Nothing Then _renderer.Dispose() : _renderer = Nothing
                If mainScreen IsNot Nothing Then mainScreen.Dispose() : mainScreen = Nothing
            End If
        End If
        Me.disposed = True
    End Sub

    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        ' Fire's Finally reaches this through the IDisposable cast.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Dim mainScreen As Form = Nothing

    Public ReadOnly Property Form() As Form
        Get
            Return mainScreen
        End Get
    End Property

    ''' <summary>
    ''' Fades out before swapping areas so the change is hidden. AreaName is recorded so that
    ''' SaveData and LoadData can restore the area. Pending hero actions and the animation frame are
    ''' reset. Town music always plays afterwards.
    ''' </summary>
    Public Sub ChangeArea(ByVal areaName As String, ByVal location As Point)
        Renderer.FadeOut()

        _currentArea = CType(Area.LoadData(areaName + ".ini"), Area)
        _currentArea.AddActor(_hero)
        _gameInfo.AreaName = areaName

        _hero.Bounds = Area.AreaCoordToWorldCoord(location)
        _hero.ClearInstantActions()
        _hero.Frames = 0

        Renderer.FadeIn()
        Audio.Play("Town")
    End Sub

    Public Sub ChangeArea(ByVal basement As Integer, ByVal down As Boolean)
        Renderer.FadeOut()

        ' Starts at Point.Empty and is passed to CreateMaze before being used to place the hero.
        Dim location As Point = Point.Empty

        _currentArea = Area.CreateMaze(basement, location, down)
        _currentArea.AddActor(_hero)
        ' A maze has no area file, so AreaName is cleared.
        _gameInfo.AreaName = Nothing

        _hero.Bounds = Area.AreaCoordToWorldCoord(location)
        _hero.ClearInstantActions()
        _hero.Frames = 0

        Renderer.FadeIn()
        Audio.Play("Dungeon")
    End Sub

    Public Function DoFight(ByVal bossName As String) As Boolean
        ' An unknown name yields Nothing from the table, and the Clone call then throws.
        Return DoFight(CType(_bosses(bossName), Boss).Clone())
    End Function

    ''' <summary>
    ''' A boss fight shows each opening message stacked diagonally at (0,280), (78,320), (156,360)
    ''' and so on. A normal fight stops the music instead. Fight music is then started, the fight
    ''' runs, and the music playing before the fight resumes.
    ''' </summary>
    Public Function DoFight(ByVal theEnemy As Enemy) As Boolean
        Dim preMusicName As String = Audio.CurrentMusicName
        If GetType(Boss).IsInstanceOfType(theEnemy) Then
            'ボス戦の場合特別演出
            Dim nextPos As New PointF(0, 280)
            For Each message As String In CType(theEnemy, Boss).GetBeginMsgs()
                Renderer.ShowMessage(message, nextPos, 34, Color.LightCoral, 2000)
                nextPos = New PointF(nextPos.X + 78, nextPos.Y + 40)
            Next
        Else
            Audio.Stop() '音楽を止める
        End If

        Renderer.FlashScreen(1000)

        ' IsFighting reports True only while this field is set, which is from here until the fight
        ' ends.
        _fightManager = New FightManager(theEnemy)

        If Not GetType(Boss).IsInstanceOfType(theEnemy) Then
            Audio.Play("NormalFight")
        Else
            Audio.Play(CType(theEnemy, Boss).BGMName)
        End If

        _fightManager.Fire()
        ' The result is read right after Fire returns, before the manager is released.
        Dim result As Boolean = _fightManager.HeroWon

        Audio.Play(preMusicName)
        _fightManager = Nothing

        Return result
    End Function

    Public ReadOnly Property IsFighting() As Boolean
        Get
            If Me.Fight Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Throws ApplicationException so that play can unwind from any depth. Fire catches that type
    ''' and returns quietly, then disposes the instance in Finally.
    ''' </summary>
    Public Sub ExitGame()
        Throw New ApplicationException("Current game has been closed")
    End Sub

    Public Sub Wait(ByVal timeout As Integer)
        Wait(TimeSpan.FromMilliseconds(timeout))
    End Sub

    ''' <summary>
    ''' Pumps window messages at least once, even for a zero timeout, then sleeps in 10 ms steps, so
    ''' the wait is only as fine as that step. Because breaking is checked on every pass, closing
    ''' the window ends the game from anywhere Wait is running.
    ''' </summary>
    Public Sub Wait(ByVal timeout As TimeSpan)
        Dim start As DateTime = DateTime.Now
        Do
            Application.DoEvents() '該当ファンクションはWindowsイベントにヒモづいているのでDoEvents呼び出し
            Dim spend As TimeSpan = DateTime.Now.Subtract(start)
            If spend >= timeout Then Exit Do
            System.Threading.Thread.Sleep(10)
            If breaking Then Me.ExitGame()
        Loop
    End Sub

    Private breaking As Boolean = False

    ''' <summary>
    ''' Input is read only when the hero has no pending action and no actor is busy, so each press
    ''' queues exactly one step. The keys are checked in this priority: Right, Left, Down, Up,
    ''' Enter, Space.
    ''' </summary>
    Private Sub DoMainLoop()
        '初期表示内容の描画
        Application.DoEvents()

        Dim FPS As TimeSpan = TimeSpan.FromMilliseconds(50) '50ms/frame
        Do While Not breaking
            Dim spendTimeSpan As TimeSpan
            Dim actionBeginAt As DateTime = DateTime.Now

            With Me.Hero
                If Not .HasInstantAction() AndAlso Not CurrentArea.IsAnyoneBusy() Then
                    If _keyboard.IsDown(Keys.Right) Then
                        .AddInstantAction("10 STEPRIGHT")
                    ElseIf _keyboard.IsDown(Keys.Left) Then
                        .AddInstantAction("10 STEPLEFT")
                    ElseIf _keyboard.IsDown(Keys.Down) Then
                        .AddInstantAction("10 STEPDOWN")
                    ElseIf _keyboard.IsDown(Keys.Up) Then
                        .AddInstantAction("10 STEPUP")
                    ElseIf _keyboard.IsDown(Keys.Enter, True) Then
                        '足元のアクター、なければ向いている方向のアクターに Contact を送る
                        Dim region As Rectangle = .Bounds
                        ' Enter first contacts an actor in the hero's own bounds. If there is
                        ' none, or it declines, the actor one chip ahead in the facing direction
                        ' is contacted.
                        Dim theActor As Actor = CurrentArea.GetActor(Me.Hero, region)
                        If theActor Is Nothing OrElse Not theActor.Interrupt(Action.Interrupting.Contact, Nothing) Then
                            Select Case .Direction
                                Case Direction.Right : region.Offset(Area.ChipWidth, 0)
                                Case Direction.Left : region.Offset(-Area.ChipWidth, 0)
                                Case Direction.Down : region.Offset(0, Area.ChipHeight)
                                Case Direction.Up : region.Offset(0, -Area.ChipHeight)
                            End Select
                            theActor = CurrentArea.GetActor(Me.Hero, region)
                            If theActor IsNot Nothing Then theActor.Interrupt(Action.Interrupting.Contact, Nothing)
                        End If
                    ElseIf _keyboard.IsDown(Keys.Space, True) Then
                        ' Shown modally, so the loop is blocked until the dialog closes.
                        Dim statusDialog As New Status()
                        statusDialog.ShowDialog(Me.Form)
                        statusDialog.Dispose()
                        statusDialog = Nothing
                    End If
                End If
            End With

            For Each eachActor As Actor In CurrentArea.GetActors()
                eachActor.Proceed()
            Next

            Renderer.RefreshScreen()

            '経過時間の取得
            spendTimeSpan = DateTime.Now.Subtract(actionBeginAt)
            ' Pads each frame to 50 ms; a 30 ms frame waits 20 ms. A frame of 50 ms or more still
            ' calls Wait(0) so that messages are pumped and breaking is checked.
            If FPS.CompareTo(spendTimeSpan) > 0 Then
                Wait(FPS.Subtract(spendTimeSpan))
            Else
                Wait(0)
            End If
        Loop
    End Sub

    '既存ゲームを引き継ぐのかどうか、で変わる
    Public Shared Sub Fire(ByVal [continue] As Boolean)
        ' A continued game builds the defaults first and then overwrites them with saved data. A
        ' new game asks for a name, and an empty answer (which is also what Cancel returns) ends
        ' without starting. Finally disposes whatever was built, even after a load failure, and
        ' other exceptions go to Trace.Fail.
        Try
            If [continue] Then
                _current = New Instances()
                If Not _current.LoadData() Then
                    Util.Logging("データの読み込みに失敗しました。")
                    Exit Sub
                End If
            Else
                Dim playerName As String = InputBox("プレーヤーの名前を入力してください。", "New Game", "Player")

                If playerName <> "" Then
                    _current = New Instances()
                    _current._hero.Name = playerName
                Else
                    Exit Sub
                End If
            End If
            _current.DoMainLoop()
        Catch ex As ApplicationException
            Return
        Catch ex As Exception
            System.Diagnostics.Trace.Fail(ex.ToString())
        Finally
            If _current IsNot Nothing Then
                DirectCast(_current, IDisposable).Dispose()
                _current = Nothing
            End If
        End Try
    End Sub
End Class
