Imports System.IO

Public Class FightTests
    ''' <summary>
    ''' Press queues keys in Game.Presses. Game's answer timer posts at most one of them each tick,
    ''' and only while a fight shows a big message, so the keys reach the fight in order, one input
    ''' at a time.
    ''' </summary>
    Private Shared Sub Press(ByVal ParamArray keys() As Keys)
        For Each key As Keys In keys
            Game.Presses.Enqueue(key)
        Next
    End Sub

    ''' <summary>
    ''' A one-shot step that moves the game to the given basement floor through ChangeArea.
    ''' </summary>
    Private Shared Function ToFloor(ByVal basement As Integer) As Func(Of Boolean)
        Return Game.Does(Sub() Instances.Current.ChangeArea(basement, True))
    End Function

    <Fact>
    Public Sub EachBossFightStartsFromTheLoadedBoss_EvenAfterTheHeroEscaped()
        Game.Presses.Clear()
        ' Five keys per fight. Assert.Empty at the end checks that every key was asked for and
        ' used up.
        Press(Keys.Space, Keys.Space, Keys.Down, Keys.Down, Keys.Space, Keys.Space, Keys.Down, Keys.Down, Keys.Space, Keys.Space)
        Game.Play(False,
            ToFloor(1),
            Game.Interrupt("Golem", Action.Interrupting.Contact), AddressOf Game.Settled,
            Game.Interrupt("Golem", Action.Interrupting.Contact), AddressOf Game.Settled,
            Function()
                Assert.Equal({"150 NormalBoss", "150 NormalBoss"}, Game.FightStarts)
                Assert.False(Instances.Current.GameInfo.IsDefeated("Golem"))
                Assert.Equal(2, Instances.Current.GameInfo.Fight)
                Assert.Equal("Dungeon", Instances.Current.Audio.CurrentMusicName)
                Return True
            End Function)
        Assert.Empty(Game.Presses)
    End Sub

    <Fact>
    Public Sub BeatingABossIsRecorded_AndItsActorThenSaysSo()
        Game.Presses.Clear()
        ' Eight Space pairs. A Does step between the two contacts clears whatever keys the first
        ' fight did not use, so none leak into the second contact.
        For i As Integer = 1 To 8
            Press(Keys.Space, Keys.Space)
        Next
        Game.Play(False,
            ToFloor(1),
            Game.Does(Sub() Instances.Current.Hero.Weapon = CType(Instances.Current.GetItem("Sword").Clone(), Weapon)),
            Game.Interrupt("Golem", Action.Interrupting.Contact), AddressOf Game.Settled,
            Game.Does(Sub() Game.Presses.Clear()),
            Game.Interrupt("Golem", Action.Interrupting.Contact), AddressOf Game.Settled,
            Function()
                With Instances.Current.GameInfo
                    Assert.True(.IsDefeated("Golem"))
                    Assert.Equal(1, .Win)
                    Assert.Equal(1500, .Money)
                End With
                ' Game.Shown collects each message box text as the answerer clicks it. Its last
                ' entry is what the defeated Golem's actor says on the second contact.
                Assert.Equal("Only rubble remains.", Game.Shown.Last())
                Return True
            End Function)
    End Sub

    <Fact>
    Public Sub TechniquesAndToolsHitTheEnemyAndUseUpTPAndTools()
        Game.Presses.Clear()
        ' After Down and Space, the letters S, L, A, S, H are typed as a word into the fight's
        ' input.
        Press(Keys.Down, Keys.Space, Keys.S, Keys.L, Keys.A, Keys.S, Keys.H)
        Press(Keys.Down, Keys.Down, Keys.Down, Keys.Space, Keys.Space)
        Press(Keys.Down, Keys.Down, Keys.Space, Keys.Space)
        Game.Play(False,
            Function()
                With Instances.Current
                    ' The last letter comes twice, as a key held down repeats it, before the typing
                    ' loop looks again.
                    Dim repeated As Boolean = False
                    ' The flag lets this handler post only one extra H, so the repeat happens once
                    ' and the queued keys that follow still line up.
                    AddHandler .Form.KeyDown, Sub(sender, e)
                                                  If e.KeyCode = Keys.H AndAlso Not repeated Then repeated = True : Game.Post(Keys.H)
                                              End Sub
                    .Hero.Weapon = CType(.GetItem("Sword").Clone(), Weapon)
                    .Hero.Tools.Add(.GetItem("Bomb"))
                    .DoFight("Golem")
                    ' Game.LastEnemy is the enemy noted at the fight's first tick. The TP drop
                    ' shows a technique was used, and the empty tool list shows the bomb was
                    ' spent.
                    Assert.True(Game.LastEnemy.LP <= 150 - 57)
                    Assert.True(.Hero.TP < 100)
                    Assert.Equal(0, .Hero.Tools.Count)
                End With
                Return True
            End Function)
        Assert.Empty(Game.Presses)
    End Sub

    <Fact>
    Public Sub TheTwentiethWinRaisesTheChosenValue_WhichStatusShowsAndTheSaveKeeps()
        Game.Presses.Clear()
        Press(Keys.Space, Keys.Space)
        ' The answerer clicks the LevelUp button whose text starts with "Strength". That button
        ' raises the value by one, so 40 becomes the 41 asserted below.
        Game.Raise = "Strength"
        Game.Play(False,
            Function()
                With Instances.Current
                    .GameInfo.Win = 19
                    Dim enemy As New Enemy(0)
                    ' With Win at 19 and an enemy at 1 LP, a single won fight makes the twentieth
                    ' win. DoFight returns True for that win.
                    enemy.LP = 1
                    Assert.True(.DoFight(enemy))
                    Assert.Equal(20, .GameInfo.Win)
                    Assert.Equal(41, .Hero.Strength)
                    Assert.Equal(51, New Enemy(0).MaxLP)
                    Dim status As New Status()
                    status.Show()
                    Assert.Equal("41", status.Controls.Find("strengthValue", True)(0).Text)
                    status.Close()
                    Assert.True(.SaveData())
                End With
                Return True
            End Function)
        ' This runs after Play has returned and the game has closed, so it reads the file SaveData
        ' wrote.
        Assert.Contains("Strength=41", File.ReadAllLines("SavedHero.ini"))
    End Sub

    <Fact>
    Public Sub LosingAllLPEndsTheGame()
        ' The hero is kept in a local because Instances.Current is Nothing once the lost game has
        ' ended.
        Dim hero As Hero = Nothing
        Game.Presses.Clear()
        Press(Keys.Space, Keys.Space)
        Game.Play(False,
            Function()
                hero = Instances.Current.Hero
                hero.LP = 1
                Instances.Current.DoFight(New Enemy(0))
                Return True
            End Function)
        Assert.Equal(0, hero.LP)
        Assert.Null(Instances.Current)
    End Sub

    <Fact>
    Public Sub BeyondTheBeatenDragonLiesTheEnding()
        ' The last step keeps returning False, and is retried each tick, until the music changes
        ' to "Ending". If it never changes, Play's two-minute deadline fails the test.
        Game.Play(False,
            ToFloor(2),
            Game.Does(Sub() Instances.Current.GameInfo.AddDefeated("Dragon")),
            Game.Interrupt("Dragon", Action.Interrupting.Contact),
            Function() Instances.Current.Audio.CurrentMusicName = "Ending")
    End Sub
End Class
