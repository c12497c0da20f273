Imports System.IO

Public Class TownTests
    ''' <summary>
    ''' A step that interrupts the tagged actor of the current area as if the hero touched it.
    ''' </summary>
    Private Shared Function Contact(ByVal tag As String) As Func(Of Boolean)
        Return Game.Interrupt(tag, Action.Interrupting.Contact)
    End Function

    <Fact>
    Public Sub NewGame_AsksForANameAndOpensTheGameWindowInTownWithItsMusic()
        Game.Play(False, Function()
                             With Instances.Current
                                 Assert.Equal("Tester", .Hero.Name)
                                 Assert.Equal(New Size(640, 480), .Form.ClientSize)
                                 Assert.Equal("Town", .GameInfo.AreaName)
                                 Assert.Equal(New Rectangle(160, 224, 32, 32), .Hero.Bounds)
                                 Assert.Equal("Town", .Audio.CurrentMusicName)
                                 Assert.True(.Audio.IsPlayingBGM())
                             End With
                             Return True
                         End Function)
    End Sub

    <Fact>
    Public Sub Walking_MovesTheHeroTileByTile_AndBumpingTheSignShowsItsMessage()
        Dim walkerStart As Rectangle
        Game.Play(False,
            Game.Does(Sub() walkerStart = Game.Actor("Walker").Bounds),
            Game.Walk("STEPRIGHT", "STEPRIGHT", "STEPRIGHT", "STEPRIGHT"),
            Function()
                ' Four steps right from tile (5,7) would reach (9,7). The hero ends at (8,7),
                ' because one step bumps the sign and shows its message instead of moving him.
                Assert.Equal(New Point(8, 7), Instances.Current.GameInfo.Location)
                Assert.Equal(New Rectangle(256, 224, 32, 32), Instances.Current.Hero.Bounds)
                Assert.Equal({"Inn, shop and smith to the north. The field lies through the east gate."}, Game.Shown)
                ' The Walker moves on its own while the hero walks.
                Assert.NotEqual(walkerStart, Game.Actor("Walker").Bounds)
                Return True
            End Function)
    End Sub

    <Fact>
    Public Sub ThePlazaGreetsOnEnterAndOnLeave()
        Game.Play(False,
            Game.Walk("STEPRIGHT", "STEPRIGHT", "STEPRIGHT", "STEPDOWN", "STEPDOWN", "STEPDOWN", "STEPDOWN"),
            Game.Walk("STEPUP"),
            Function()
                ' Stepping onto the plaza and stepping back off it each show one message.
                Assert.Equal({"You step onto the plaza.", "You leave the plaza."}, Game.Shown)
                Return True
            End Function)
    End Sub

    <Fact>
    Public Sub TheEldersTaleFollowsTheAnswerAndTheDefeatedBosses()
        ' The first contact gets the default Yes and hears the tale. The second is answered "No".
        ' With the Golem defeated, the third goes straight to its line without asking the
        ' question.
        Game.Play(False,
            Contact("Elder"), AddressOf Game.Settled,
            Game.Does(Sub() Game.Answers.Enqueue("No")), Contact("Elder"), AddressOf Game.Settled,
            Game.Does(Sub() Instances.Current.GameInfo.AddDefeated("Golem")), Contact("Elder"), AddressOf Game.Settled,
            Function()
                Dim question As String = "Will you hear an old man's tale?"
                Assert.Equal({question, "A golem guards the cave east of the field. Beyond it sleeps a dragon.",
                              question, "Then take care, young one.",
                              "You beat the golem! The dragon waits on the floor below."}, Game.Shown)
                Return True
            End Function)
    End Sub

    <Fact>
    Public Sub TheInnHealsForMoneyAndSavesAHeroWithoutWeapon_AndLoadDataContinuesThatGame()
        ' The save file is deleted so that the file checked after this Play can only have come
        ' from this inn visit.
        File.Delete("SavedHero.ini")
        Game.Play(False,
            Game.Does(Sub() Instances.Current.Hero.LP = 1), Contact("Inn"), AddressOf Game.Settled,
            Function()
                With Instances.Current
                    ' The inn heals from 1 to 300 LP and leaves 900 money.
                    Assert.Equal(300, .Hero.LP)
                    Assert.Equal(900, .GameInfo.Money)
                    Assert.Contains("セーブしました。", Game.Shown)
                End With
                Return True
            End Function)
        Assert.DoesNotContain("Weapon=", File.ReadAllText("SavedHero.ini"))
        ' Play(True) makes Fire continue from the save. The hero returns at the town start bounds
        ' and is the last actor of the area.
        Game.Play(True, Function()
                            With Instances.Current
                                Assert.Equal("Tester", .Hero.Name)
                                Assert.Null(.Hero.Weapon)
                                Assert.Equal(900, .GameInfo.Money)
                                Assert.Equal(New Rectangle(160, 224, 32, 32), .Hero.Bounds)
                                Assert.Same(.Hero, .CurrentArea.GetActors().Last())
                            End With
                            Return True
                        End Function)
    End Sub

    <Fact>
    Public Sub LoadData_WithoutASavedGameLogsTheFailureAndEnds()
        File.Delete("SavedGameInfo.ini")
        File.Delete("RPG.log")
        ' Fire is called directly, without Play's timers. With SavedGameInfo.ini missing, the game
        ' ends without a window, and the log is read back as Shift-JIS.
        Instances.Fire(True)
        Assert.Null(Instances.Current)
        Assert.Equal("データの読み込みに失敗しました。" & Environment.NewLine, File.ReadAllText("RPG.log", System.Text.Encoding.GetEncoding("Shift-JIS")))
    End Sub

    <Fact>
    Public Sub TheShopSellsItsWares()
        Game.Play(False,
            Contact("Shop"),
            Function()
                ' The shop form opens only after the contact is handled, so this step returns
                ' False and is retried until the form exists.
                Dim shop As Shop = Application.OpenForms.OfType(Of Shop)().FirstOrDefault()
                If shop Is Nothing Then Return False
                Dim list As ListBox = CType(shop.Controls.Find("itemList", True)(0), ListBox)
                Assert.Equal({"Herb", "Bomb", "Map", "GPS", "Sword", "Axe", "Leather", "Plate"}, list.Items.Cast(Of String)())
                ' Index 4 is "Sword". Buying it equips it and leaves 800 money.
                list.SelectedIndex = 4
                CType(shop.Controls.Find("operation", True)(0), Button).PerformClick()
                CType(shop.Controls.Find("exitShop", True)(0), Button).PerformClick()
                Return True
            End Function,
            AddressOf Game.Settled,
            Function()
                Assert.Equal("Sword", Instances.Current.Hero.Weapon.Tag)
                Assert.Equal(800, Instances.Current.GameInfo.Money)
                Return True
            End Function)
    End Sub

    <Fact>
    Public Sub TheSmithForgesTheWeaponsItKnows()
        Game.Play(False,
            Game.Does(Sub() Instances.Current.Hero.Weapon = CType(Instances.Current.GetItem("Sword").Clone(), Weapon)),
            Contact("Smith"), AddressOf Game.Settled,
            Function()
                ' The smith forges the equipped sword to a Forged value of 10, money ends at 900,
                ' and its completion message is among those shown.
                Assert.Equal(10, Instances.Current.Hero.Weapon.Forged)
                Assert.Equal(900, Instances.Current.GameInfo.Money)
                Assert.Contains("作業が完了しました。", Game.Shown)
                Return True
            End Function)
    End Sub
End Class
