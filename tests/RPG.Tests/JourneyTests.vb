''' <summary>
''' Drives the hero between areas and checks where each move lands him. StandAt puts the hero on a
''' tile and Walk steps him over an exit, while Game.Settled waits until no actor is busy before the
''' next check. The field's spring refills LP and TP, and the cave leads into maze floors. On those
''' floors, entering Down raises Breakthrough and entering Up builds a different floor with the hero
''' on its Down stairs. A second test uses Status to spend tools and checks its tile map, where the
''' hero's tile is drawn red.
''' </summary>
Public Class JourneyTests
    Private Shared Function StandAt(ByVal x As Integer, ByVal y As Integer) As Func(Of Boolean)
        ' Tiles are 32 pixels, so the field arrival at (64,224) is tile (2,7).
        Return Game.Does(Sub() Instances.Current.Hero.Bounds = Area.AreaCoordToWorldCoord(New Point(x, y)))
    End Function

    <Fact>
    Public Sub TheGateLeadsToTheField_WhoseSpringHeals_AndItsCaveToTheMazes()
        Dim floor1 As Area = Nothing
        Game.Play(False,
            StandAt(17, 7), Game.Walk("STEPRIGHT"), AddressOf Game.Settled,
            Function()
                With Instances.Current
                    Assert.Equal("Field", .GameInfo.AreaName)
                    Assert.Equal(New Rectangle(64, 224, 32, 32), .Hero.Bounds)
                    .Hero.LP = 1
                    .Hero.TP = 0
                End With
                Return True
            End Function,
            Game.Interrupt("Spring", Action.Interrupting.Contact), AddressOf Game.Settled,
            Function()
                ' The spring takes LP from 1 to 300 and TP from 0 to 100, and Shown holds exactly
                ' its one message.
                Assert.Equal(300, Instances.Current.Hero.LP)
                Assert.Equal(100, Instances.Current.Hero.TP)
                Assert.Equal({"TesterのＬＰとＴＰが、不可解な力によって完全に回復した！"}, Game.Shown)
                Return True
            End Function,
            StandAt(14, 7), Game.Walk("STEPRIGHT"),
            Function() Instances.Current.Audio.CurrentMusicName = "Dungeon",
            Function()
                With Instances.Current
                    ' This floor is kept so that a later step can check that Up builds a new Area
                    ' object and does not return to this one.
                    floor1 = .CurrentArea
                    Assert.True(floor1.IsMaze)
                    Assert.Null(.GameInfo.AreaName)
                    Assert.Equal("Dungeon", .Audio.CurrentMusicName)
                    Assert.Equal(0, .GameInfo.Breakthrough)
                    Assert.Equal(Game.Actor("Up").Bounds, .Hero.Bounds)
                End With
                Return True
            End Function,
            Game.Interrupt("Down", Action.Interrupting.Enter), AddressOf Game.Settled,
            Function()
                With Instances.Current
                    Assert.Equal(1, .GameInfo.Breakthrough)
                    Assert.Contains(Game.Actor("Dragon"), .CurrentArea.GetActors())
                End With
                Return True
            End Function,
            Game.Interrupt("Up", Action.Interrupting.Enter), AddressOf Game.Settled,
            Function()
                With Instances.Current
                    Assert.NotSame(floor1, .CurrentArea)
                    Assert.Equal(Game.Actor("Down").Bounds, .Hero.Bounds)
                    Assert.Equal(1, .GameInfo.Breakthrough)
                End With
                Return True
            End Function)
    End Sub

    <Fact>
    Public Sub TheStatusDialogUsesHerbsAndDrawsTheMapWithTheHeroOnlyForAPositioningMapper()
        Game.Play(False,
            Function()
                With Instances.Current.Hero
                    .LP = 10
                    .Tools.Add(Instances.Current.GetItem("Herb"))
                    .Tools.Add(Instances.Current.GetItem("GPS"))
                End With
                Dim status As New Status()
                status.Show()
                Dim tools As ListBox = CType(status.Controls.Find("toolList", True)(0), ListBox)
                Dim use As Button = CType(status.Controls.Find("useToolButton", True)(0), Button)
                tools.SelectedIndex = 0
                use.PerformClick()
                ' The herb raises LP from 10 to 110 and drops out of the list, leaving GPS at
                ' index 0 for the second use.
                Assert.Equal(110, Instances.Current.Hero.LP)
                Assert.Equal({"GPS"}, tools.Items.Cast(Of String)())
                tools.SelectedIndex = 0
                use.PerformClick()
                ' The map bitmap is read by reflection and has one pixel per tile. A 640×480
                ' window at 32 pixels a tile gives 20×15. The hero's start bounds (160,224) give
                ' tile (5,7), the red pixel.
                Dim map As Bitmap = CType(GetType(Status).GetField("map", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(status), Bitmap)
                Assert.Equal(New Size(20, 15), map.Size)
                Assert.Equal(Color.Red.ToArgb(), map.GetPixel(5, 7).ToArgb())
                Assert.Equal(Color.White.ToArgb(), map.GetPixel(0, 0).ToArgb())
                status.Close()
                Return True
            End Function)
    End Sub
End Class
