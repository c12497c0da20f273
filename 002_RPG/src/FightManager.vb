' Runs one battle between the hero and a single enemy and draws its on-screen status while the
' battle lasts. Fire is the entry point: it registers the instance as an extra renderer, then
' alternates hero and enemy turns until the hero's LP or the enemy's LP reaches zero or an escape
' succeeds. Each hero command is carried out by a nested manager whose DoMotion blocks in a wait
' loop, hooks its own key handlers onto Current.Form and unhooks them before returning. The
' managers read and change the hero, the enemy, FightInfo and BigMsg through Current, so Fire is
' expected to run on the instance held in Current.Fight.
Imports System.Drawing
Imports RPG.Instances

Public Class FightManager
    Implements IAdditionalRenderer

    ''' <summary>
    ''' Set once by the constructor; the attack managers lower its LP and Fire checks that LP after
    ''' every action.
    ''' </summary>
    Private currentEnemy As Enemy = Nothing
    ''' <summary>
    ''' Text of the bottom information band; most steps of the fight overwrite it before refreshing
    ''' the screen.
    ''' </summary>
    Private _fightInfo As String = ""
    ''' <summary>
    ''' Large prompt drawn near the centre; the gauge and tech managers set it while waiting for
    ''' keys and clear it afterwards.
    ''' </summary>
    Private _bigMsg As String = ""
    ''' <summary>
    ''' Built together with this object, so its nested item list first takes the hero's tools as
    ''' they are at construction time; Reset rebuilds that list later.
    ''' </summary>
    Private commandList As New CommandListBox

    ''' <summary>
    ''' The three fonts stay Nothing until Fire creates them and are disposed when Fire ends, so
    ''' Render can only work while Fire has this object registered.
    ''' </summary>
    Private smallFont As Font = Nothing
    Private mediumFont As Font = Nothing
    Private largeFont As Font = Nothing

    Public ReadOnly Property Enemy() As Enemy
        Get
            Return Me.currentEnemy
        End Get
    End Property

    Public Property FightInfo() As String
        Get
            Return _fightInfo
        End Get
        Set(ByVal value As String)
            _fightInfo = value
        End Set
    End Property

    Public Property BigMsg() As String
        Get
            Return _bigMsg
        End Get
        Set(ByVal value As String)
            _bigMsg = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the enemy; nothing is drawn or changed until Fire is called.
    ''' </summary>
    Public Sub New(ByVal theEnemy As Enemy)
        Me.currentEnemy = theEnemy
    End Sub

    ''' <summary>
    ''' Draws the stat panel in the top-left corner (labels in coral, hero values in green), the
    ''' FightInfo band below the line at y 332, the command menu, and last the big message so it
    ''' sits on top.
    ''' </summary>
    Public Sub Render(ByVal g As System.Drawing.Graphics) Implements IAdditionalRenderer.Render
        g.DrawString("LP", smallFont, Brushes.LightCoral, 8, 7)
        g.DrawString("TP", smallFont, Brushes.LightCoral, 8, 30)
        g.DrawString("OP", smallFont, Brushes.LightCoral, 120, 15)
        g.DrawString("DP", smallFont, Brushes.LightCoral, 152, 15)
        g.DrawString("MV", smallFont, Brushes.LightCoral, 184, 15)

        g.DrawString(String.Format("{0} / {1}", Current.Hero.LP, Current.Hero.MaxLP), smallFont, Brushes.LightGreen, 32, 7)
        g.DrawString(String.Format("{0} / {1}", Current.Hero.TP, Current.Hero.MaxTP), smallFont, Brushes.LightGreen, 32, 30)
        g.DrawString(Current.Hero.OP.ToString(), smallFont, Brushes.LightGreen, 120, 30)
        g.DrawString(Current.Hero.DP.ToString(), smallFont, Brushes.LightGreen, 152, 30)
        g.DrawString(Current.Hero.MV.ToString(), smallFont, Brushes.LightGreen, 184, 30)

        g.DrawString(Me.FightInfo, mediumFont, Brushes.LightGreen, 0, 336)

        ' These two lines close the 216 by 52 stat panel on its bottom and right edges; the third
        ' separates the information band.
        g.DrawLine(Pens.LightCoral, 0, 52, 216, 52)
        g.DrawLine(Pens.LightCoral, 216, 0, 216, 52)
        g.DrawLine(Pens.LightCoral, 0, 332, 640, 332)

        Me.commandList.Render(g)

        g.DrawString(Me.BigMsg, Current.Fight.largeFont, Brushes.SkyBlue, 100, 100)
    End Sub

    ''' <summary>
    ''' Set only in the enemy-defeat branch, so a fight left by a successful escape reports False.
    ''' </summary>
    Private won As Boolean = False
    Public ReadOnly Property HeroWon() As Boolean
        Get
            Return Me.won
        End Get
    End Property
    ''' <summary>
    ''' Blocks until the fight is over, redrawing through the renderer and the wait calls while it
    ''' loops.
    ''' </summary>
    Public Sub Fire()
        With Current
            .Renderer.RenderedObjectInFight = SceneRenderer.VisibilityInFight.Everything
            .GameInfo.Fight += 1
        End With
        smallFont = New Font("MS UI Gothic", 9)
        mediumFont = New Font("MS UI Gothic", 12)
        largeFont = New Font("ＭＳ Ｐゴシック", 24)

        Current.Renderer.AddRenderer(Me)

        ' Starts on the hero's turn. An action that reports HasDone False (a tech with no TP, an
        ' item that cannot be used) leaves this True, so the menu comes back without the enemy
        ' acting.
        Dim heroTurn As Boolean = True
        While True
            If heroTurn Then
                Me.BigMsg = "コマンドを選択するのぢゃ！"
                Me.FightInfo = ""
                ' Needed before every ShowDialog: the list's decided flag stays True after the
                ' last choice, and without a reset the dialog would return at once with the old
                ' index.
                Me.commandList.Reset()
                Me.commandList.ShowDialog()
                ' The menu indices are compared with HeroCommand, whose values follow the order of
                ' the menu entries.
                Select Case Me.commandList.SelectedIndex
                    Case HeroCommand.Normal
                        With New NormalAttackManager
                            .DoMotion()
                        End With
                        ' A normal attack always ends the hero's turn, hit or miss.
                        heroTurn = False
                    Case HeroCommand.Tech
                        With New TechManager
                            .DoMotion()
                            If .HasDone Then heroTurn = False
                        End With
                    Case HeroCommand.Escape
                        With New EscapeManager
                            .DoMotion()
                            ' A successful escape leaves the loop without touching won; a failed
                            ' one hands the turn to the enemy.
                            If .Succeeded Then Exit While
                            heroTurn = False
                        End With
                    Case HeroCommand.Tool
                        ' ItemListIndex is valid here because the command list only decides on the
                        ' item entry after the item list was confirmed without cancelling.
                        With New ToolManager(Me.commandList.ItemListIndex)
                            .DoMotion()
                            If .HasDone Then heroTurn = False
                        End With
                End Select
            Else
                With New EnemyAttackManager
                    .DoMotion()
                End With
                heroTurn = True
            End If

            ' Defeat of the hero is checked before defeat of the enemy, so the game-over branch
            ' takes priority whenever the hero's LP is at or below zero.
            If Current.Hero.LP <= 0 Then
                With Current
                    Me.FightInfo = .Hero.Name & "は戦闘不能に陥った。"
                    With .Renderer
                        .RefreshScreen()
                        .DoAnimation(New String() {"HM 2", "WT 1000"})
                        .RenderGameOver()
                    End With
                    .ExitGame()
                End With
            ElseIf Me.Enemy.LP <= 0 Then
                'ボスの場合，敵の最後のセリフを喋らせる。
                If TypeOf Me.Enemy Is Boss Then
                    ' Each final line of a boss is shown in turn, and every next one moves 78
                    ' right and 40 down: (0,120), then (78,160), then (156,200).
                    With DirectCast(Me.Enemy, Boss)
                        Dim location As New PointF(0, 120)
                        For Each m As String In .GetFinishMsgs
                            Current.Renderer.ShowMessage(m, location, 34, Color.Red, 2000)
                            location = New PointF(location.X + 78, location.Y + 40)
                        Next
                    End With
                End If

                Me.FightInfo = "敵の撃退に成功した！"
                With Current
                    ' Switching to NoEnemy before the refresh removes the defeated enemy from the
                    ' scene.
                    .Renderer.RenderedObjectInFight = SceneRenderer.VisibilityInFight.NoEnemy
                    .Renderer.RefreshScreen()
                    ' The reward is the enemy's Money value as it stands; wins are counted before
                    ' the level-up check.
                    .GameInfo.Money += Me.Enemy.Money
                    .GameInfo.Win += 1
                    .Audio.Stop()
                    ' A level-up dialog appears only on every twentieth win, e.g. wins 20 and 40;
                    ' other wins pause for one second instead.
                    If .GameInfo.Win Mod 20 = 0 Then
                        With New LevelUp
                            .ShowDialog(Current.Form)
                            .Dispose()
                        End With
                    Else
                        .Wait(1000)
                    End If
                End With
                Me.won = True
                Exit While
            End If
        End While
        ' Removed before the fonts are disposed, so no later screen refresh draws with disposed
        ' fonts.
        Current.Renderer.RemoveRenderer(Me)
        smallFont.Dispose()
        mediumFont.Dispose()
        largeFont.Dispose()
    End Sub

    ''' <summary>
    ''' Base of the keyboard-driven menus. Subclasses give their entries through SetItems and react
    ''' to Space and Back in OnSelected and OnBack; ShowDialog blocks until one of them calls
    ''' Decide.
    ''' </summary>
    Private MustInherit Class ListBox
        ''' <summary>
        ''' 選択可能項目
        ''' </summary>
        Private items As String() = New String() {}

        ''' <summary>
        ''' 選択されている項目のインデックス
        ''' </summary>
        Private index As Integer = 0

        ''' <summary>
        ''' リストボックスの可視・不可視
        ''' </summary>
        Private visible As Boolean = False

        ''' <summary>
        ''' 選択済みか
        ''' </summary>
        Private decided As Boolean = False

        ''' <summary>
        ''' 「ひとつ前に戻る」ボタンが押されたか
        ''' </summary>
        Private canceled As Boolean = False

        ''' <summary>
        ''' 選択された場合に呼ばれる
        ''' </summary>
        Protected MustOverride Sub OnSelected()

        ''' <summary>
        ''' キャンセルされた際に呼ばれる
        ''' </summary>
        Protected MustOverride Sub OnBack()

        ''' <summary>
        ''' 自分を描画する。
        ''' </summary>
        Public MustOverride Sub Render(ByVal g As Graphics)

        ''' <summary>
        ''' 選択可能項目を設定する
        ''' </summary>
        Protected Sub SetItems(ByVal items As String())
            Me.items = items
        End Sub

        ''' <summary>
        ''' 選択されているインデックスを返す
        ''' </summary>
        Public ReadOnly Property SelectedIndex() As Integer
            Get
                Return Me.index
            End Get
        End Property

        ''' <summary>
        ''' 表示されているかどうか。
        ''' </summary>
        Public Property IsVisible() As Boolean
            Get
                Return Me.visible
            End Get
            Set(ByVal value As Boolean)
                Me.visible = value
            End Set
        End Property

        ''' <summary>
        ''' 状態をリセットする
        ''' </summary>
        Public Overridable Sub Reset()
            Me.index = 0
            Me.decided = False
            Me.canceled = False
        End Sub

        ''' <summary>
        ''' 選択状態にする
        ''' </summary>
        Protected Sub Decide()
            Me.decided = True
        End Sub

        ''' <summary>
        ''' 「ひとつ前に戻る」ボタンが押されていればTrue
        ''' </summary>
        Public Property IsCanceled() As Boolean
            Get
                Return Me.canceled
            End Get
            Set(ByVal value As Boolean)
                Me.canceled = value
            End Set
        End Property

        ''' <summary>
        ''' Up and Down keep the index within 0 to Length - 1; with an empty item array neither key
        ''' moves it, yet Space still calls OnSelected.
        ''' </summary>
        Private Sub KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            If e.KeyCode = Keys.Down Then
                If Me.index < Me.items.Length - 1 Then
                    Me.index += 1
                End If
            ElseIf e.KeyCode = Keys.Up Then
                If 0 < Me.index Then
                    Me.index -= 1
                End If
            ElseIf e.KeyCode = Keys.Space Then
                Me.OnSelected()
            ElseIf e.KeyCode = Keys.Back Then
                Me.OnBack()
            End If
        End Sub

        Protected Sub GetInputFocus()
            ' Every GetInputFocus must be paired with ReleaseInputFocus, or the same key press
            ' would reach this list again in later dialogs.
            AddHandler Current.Form.KeyDown, AddressOf KeyDown
        End Sub

        Protected Sub ReleaseInputFocus()
            RemoveHandler Current.Form.KeyDown, AddressOf KeyDown
        End Sub

#Region "てすと"
        ''' <summary>
        ''' ダイアログを表示
        ''' </summary>
        Public Sub ShowDialog()
            ' Loops every 50 ms; DoEvents lets pending key presses run KeyDown, whose OnSelected
            ' or OnBack may call Decide and so end the loop. The flag is not cleared here, so
            ' callers reset first.
            Me.GetInputFocus()

            Me.visible = True
            While Not Me.decided
                Current.Wait(50)
                Application.DoEvents()
                Current.Renderer.RefreshScreen()
            End While

            Me.visible = False
            Me.ReleaseInputFocus()
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' The main hero menu; its fourth entry opens a nested item list on the right.
    ''' </summary>
    Private Class CommandListBox
        Inherits ListBox

        ''' <summary>
        ''' The entry order must match HeroCommand, since Fire reads the chosen index as that enum.
        ''' </summary>
        Private listItems As String() = New String() {"たたかふ", "特殊技", "逃げる", "アイテム"}
        Private itemList As New CommandListBox.ItemListBox

        Public Sub New()
            Me.SetItems(listItems)
        End Sub

        Public ReadOnly Property ItemListIndex() As Integer
            Get
                Return Me.itemList.SelectedIndex
            End Get
        End Property

        Protected Overrides Sub OnSelected()
            ' Indices 0 to 2 (attack, tech, escape) are confirmed at once.
            If Me.SelectedIndex <= 2 Then
                Me.Decide()
            ElseIf Current.Hero.Tools.Count > 0 Then
                With Me.itemList
                    .Reset()
                    .IsVisible = True
                    ' The menu drops its own key handler while the item list is open, so Up, Down
                    ' and Space move only the item list; it takes the handler back afterwards.
                    ReleaseInputFocus()
                    .ShowDialog()
                    GetInputFocus()
                    .IsVisible = False
                    ' Back in the item list sets IsCanceled, so the command menu stays open for
                    ' another choice.
                    If Not .IsCanceled Then
                        Me.Decide()
                    End If
                End With
            Else
                ' With no tools only a message is shown and the menu stays open.
                Current.Fight.FightInfo = "アイテムはひとつもありません"
            End If
        End Sub

        Protected Overrides Sub OnBack()
            ' 左右どちらの項目にいようが一つ前の項目には戻らない
        End Sub

        ''' <summary>
        ''' The frame is 82 by 82 for four 20-pixel rows, and the highlight row is at 73 + 20 *
        ''' index, e.g. index 3 gives y 133; while the item list is open the menu is drawn in grey.
        ''' </summary>
        Public Overrides Sub Render(ByVal g As System.Drawing.Graphics)
            If Me.IsVisible Then
                If Not Me.itemList.IsVisible Then
                    g.DrawRectangle(Pens.Red, New Rectangle(16, 72, 82, 82))
                    g.FillRectangle(Brushes.DarkRed, New Rectangle(17, 73 + 20 * Me.SelectedIndex, 80, 20))
                    Dim listFont As New Font("ＭＳ Ｐゴシック", 12)
                    For i As Integer = 0 To Me.listItems.Length - 1
                        g.DrawString(Me.listItems(i), listFont, Brushes.White, 17, 73 + 20 * i)
                    Next
                    listFont.Dispose()
                Else
                    g.DrawRectangle(Pens.Red, New Rectangle(16, 72, 82, 82))
                    g.FillRectangle(Brushes.Gray, New Rectangle(17, 73 + 20 * Me.SelectedIndex, 80, 20))
                    Dim grayFont As New Font("ＭＳ Ｐゴシック", 12)
                    For i As Integer = 0 To Me.listItems.Length - 1
                        g.DrawString(Me.listItems(i), grayFont, Brushes.DarkGray, 17, 73 + 20 * i)
                    Next
                    grayFont.Dispose()
                End If
            End If
            ' Always called; the item list checks its own visibility.
            Me.itemList.Render(g)
        End Sub

        Private Class ItemListBox
            Inherits ListBox

            Private listItems As String() = New String() {}

            Private Sub RefreshList()
                ' ReDim to Count - 1 gives one slot per tool, e.g. three tools give indices 0 to
                ' 2, and no tools give an empty array.
                ReDim Me.listItems(Current.Hero.Tools.Count - 1)
                For i As Integer = 0 To Me.listItems.Length - 1
                    Me.listItems(i) = Current.Hero.Tools(i).Name
                Next
                ' ReDim creates a new array, so SetItems must run again for the base class to see
                ' it.
                Me.SetItems(listItems)
            End Sub

            Public Sub New()
                Me.RefreshList()
            End Sub

            ''' <summary>
            ''' Clears the base state first and then rebuilds the entries from the hero's current
            ''' tools, so items used in earlier turns disappear.
            ''' </summary>
            Public Overrides Sub Reset()
                MyBase.Reset()
                Me.RefreshList()
            End Sub

            ''' <summary>
            ''' Selecting and backing out both end the dialog; IsCanceled is the only thing that
            ''' tells the two apart.
            ''' </summary>
            Protected Overrides Sub OnSelected()
                Me.IsCanceled = False
                Me.Decide()
            End Sub

            Protected Overrides Sub OnBack()
                Me.IsCanceled = True
                Me.Decide()
            End Sub

            Public Overrides Sub Render(ByVal g As System.Drawing.Graphics)
                If Me.IsVisible Then
                    'すこし明るい赤で枠
                    Dim listFont As New Font("ＭＳ Ｐゴシック", 12)
                    ' The frame grows with the number of tools: three items give a height of 62.
                    g.DrawRectangle(Pens.Red, New Rectangle(98, 72, 82, 20 * (Me.listItems.Length) + 2))
                    g.FillRectangle(Brushes.DarkRed, New Rectangle(99, 73 + 20 * Me.SelectedIndex, 80, 20))
                    For i As Integer = 0 To Me.listItems.Length - 1
                        g.DrawString(Me.listItems(i), listFont, Brushes.White, 99, 73 + 20 * i)
                    Next
                    listFont.Dispose()
                End If
            End Sub
        End Class
    End Class

    'Form遷移のラグを無くしたい
    Private Class NormalAttackManager
        Implements IAdditionalRenderer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Gauge value from 0 to 100; it sets the bar width and the damage bonus.
        ''' </summary>
        Private power As Integer = 0
        Private hit As Boolean = False
        Public Sub DoMotion()
            Current.Fight.BigMsg = "Stop Near 100!"

            Me.power = 0
            Me.hit = False

            AddHandler Current.Form.KeyDown, AddressOf Me.KeyDown
            Current.Renderer.AddRenderer(Me)

            ' The gauge speed grows with the enemy's MV over the hero's: both at 10 gives 0.2 per
            ' 10 ms tick, so about 500 ticks to reach 100.
            Dim aniMV As Double = Current.Fight.Enemy.MV / Current.Hero.MV / 5
            Dim cnt As Double = 0
            While Not hit
                cnt += aniMV
                ' Fix truncates; once the value passes 100 it counts as a miss and power falls
                ' back to 0.
                Me.power = CInt(Fix(cnt))
                If 100 < Me.power Then
                    Me.power = 0
                    Exit While
                End If
                Current.Renderer.RefreshScreen()
                Current.Wait(10)
            End While

            Current.Renderer.RemoveRenderer(Me)
            RemoveHandler Current.Form.KeyDown, AddressOf Me.KeyDown

            'BigMsg消す。
            Current.Fight.BigMsg = ""
            Current.Renderer.RefreshScreen()

            'power >= 100とするとバグる。
            If Me.power = 100 Then
                Current.Renderer.DoAnimation(New String() {"FL 300"})
            End If

            Current.Renderer.DoAnimation(New String() {"HM 5", "WT 100", "HM 0", "WT 100", "HM 1", "DE 3, 0, 0", "SE 1", "WT 500"})

            With Current
                Dim damage As Integer = 0
                ' Below 100: OP 40, power 50, enemy DP 20 gives 40 * 250 \ 200 = 50 minus 15 = 35.
                ' Exactly 100 gives OP * 300 \ 200 with enemy DP ignored, e.g. 60.
                If Me.power < 100 Then
                    damage = Math.Max(0, .Hero.OP * (200 + Me.power) \ 200 - .Fight.Enemy.DP * 3 \ 4)
                Else
                    damage = .Hero.OP * (200 + Me.power) \ 200
                End If
                ' Random.Next excludes its upper bound, so the factor is 95 to 104 percent: 35
                ' becomes 33 to 36.
                damage = damage * (New Random).Next(95, 105) \ 100

                .Fight.Enemy.LP -= damage
                .Fight.FightInfo = String.Format("敵に{0}のダメージ！", damage)

                ' Values 0 to 4 out of 0 to 99 give a five-in-a-hundred chance of wearing the
                ' weapon by one step.
                If Not .Hero.Weapon Is Nothing AndAlso (New Random).Next(0, 100) < 5 Then
                    .Hero.Weapon.Broken += 1
                End If

                .Renderer.RefreshScreen()
                .Wait(1000)
            End With
        End Sub

        Private Sub KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            If e.KeyCode = Keys.Space Then
                hit = True
            End If
        End Sub

        'この際だから，Rendererに渡すようにしてしまえ。
        Private Sub IAdditionalRenderer_Render(ByVal g As System.Drawing.Graphics) Implements IAdditionalRenderer.Render
            ' The fill is 202 pixels wide at 100, so power 50 draws 101 pixels.
            g.DrawRectangle(Pens.Gray, New Rectangle(208, 164, 204, 24))
            g.FillRectangle(Brushes.SkyBlue, New Rectangle(209, 165, power * 202 \ 100, 22))
        End Sub
    End Class

    Private Class TechManager
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Number of spell letters typed correctly so far.
        ''' </summary>
        Private index As Integer = 0
        Private spell As String = ""
        Private done As Boolean = False
        Public ReadOnly Property HasDone() As Boolean
            Get
                Return Me.done
            End Get
        End Property

        Public Sub DoMotion()
            ' With no TP, HasDone stays False, so Fire brings the menu back without the enemy
            ' acting.
            If Current.Hero.TP = 0 Then
                With Current
                    .Fight.FightInfo = "もう特殊技を使える状況にありません。"
                    .Renderer.RefreshScreen()
                    .Wait(1000)
                End With
                Me.done = False
                Exit Sub
            End If

            Current.Fight.BigMsg = "Input the Code!"

            Dim mulOP As Integer = 100
            Dim mulDP As Integer = 100
            Dim motions As String() = New String() {}
            With Current.Hero
                ' With a weapon, Tech2 is used when CanUseTech2 is set and Tech1 otherwise;
                ' without one a built-in spell doubles OP with the plain enemy DP.
                If Not .Weapon Is Nothing Then
                    With .Weapon
                        If Not .CanUseTech2 Then
                            With .Tech1
                                Me.spell = .Name
                                mulOP = .MulOP
                                mulDP = .MulDP
                                motions = .GetMotions()
                            End With
                        Else
                            With .Tech2
                                Me.spell = .Name
                                mulOP = .MulOP
                                mulDP = .MulDP
                                motions = .GetMotions()
                            End With
                        End If
                    End With
                Else
                    Me.spell = "Bakuretuken"
                    mulOP = 200
                    mulDP = 100
                    motions = New String() {"FL 100", "DE 5, 0, 0", "SE 0", "WT 1000"}
                End If
            End With

            Me.index = 0
            AddHandler Current.Form.KeyDown, AddressOf Me.KeyDown
            Dim inpt As Boolean = False
            Dim aniTP As Double = 0.1
            ' TP drains by 0.1 per 10 ms tick while the player types. Fix makes TP 30 show as 29
            ' after the first tick and then drop one point every ten ticks; what was drained stays
            ' spent even on success.
            Dim cnt As Double = Current.Hero.TP
            While True
                cnt -= aniTP
                Current.Hero.TP = CInt(Fix(cnt))
                Current.Renderer.RefreshScreen()
                Current.Wait(10)
                ' Success is checked first, so a spell finished on the tick where TP reaches 0
                ' still counts.
                If Me.index = Me.spell.Length Then
                    inpt = True
                    Exit While
                ElseIf Current.Hero.TP = 0 Then
                    inpt = False
                    Exit While
                End If
            End While
            RemoveHandler Current.Form.KeyDown, AddressOf Me.KeyDown

            'BigMsg消す。
            Current.Fight.BigMsg = ""
            Current.Renderer.RefreshScreen()

            If Not inpt Then
                With Current
                    .Fight.FightInfo = "入力をミスった！"
                    .Renderer.RefreshScreen()
                    .Wait(1000)
                End With
                ' A failed input still uses up the hero's turn.
                Me.done = True
                Exit Sub
            Else
                Current.Renderer.DoAnimation(motions)

                With Current
                    ' OP 40 with mulOP 200 gives 80; DP 20 with mulDP 100 gives 20, then 15 after
                    ' the three-quarters step, so 65, which the random factor turns into 61 to 67.
                    Dim damage As Integer = Math.Max(0, .Hero.OP * mulOP \ 100 - (.Fight.Enemy.DP * mulDP \ 100) * 3 \ 4)
                    damage = damage * (New Random).Next(95, 105) \ 100
                    .Fight.Enemy.LP -= damage
                    .Fight.FightInfo = String.Format("敵に{0}のダメージ！", damage)

                    If Not .Hero.Weapon Is Nothing AndAlso (New Random).Next(0, 100) < 5 Then
                        .Hero.Weapon.Broken += 1
                    End If

                    .Renderer.RefreshScreen()
                    .Wait(1000)
                End With
            End If

            Me.done = True
        End Sub

        Private Sub KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            ' Letters match because Keys values for A to Z equal the upper-case character codes. A
            ' wrong key, or any key after the last letter, is ignored, not penalised.
            If Me.index < Me.spell.Length AndAlso AscW(Char.ToUpper(Me.spell(Me.index))) = e.KeyCode Then
                Current.Audio.Play(SoundEffect.Shot)
                Me.index += 1
                Current.Fight.BigMsg = Me.spell.Substring(0, Me.index)
            End If
        End Sub

    End Class

    Private Class EscapeManager
        Implements IAdditionalRenderer

        Public Sub New()
        End Sub

        Private power As Integer = 0
        Private hit As Boolean = False
        Private _succeeded As Boolean = False
        Public ReadOnly Property Succeeded() As Boolean
            Get
                Return Me._succeeded
            End Get
        End Property
        Public Sub DoMotion()
            Current.Fight.BigMsg = "Stop Near 100!"

            Me.power = 0
            Me.hit = False

            AddHandler Current.Form.KeyDown, AddressOf Me.KeyDown
            Current.Renderer.AddRenderer(Me)

            ' Same gauge and speed as the normal attack, including the overshoot that resets power
            ' to 0.
            Dim aniMV As Double = Current.Fight.Enemy.MV / Current.Hero.MV / 5
            Dim cnt As Double = 0
            While Not Me.hit
                cnt += aniMV
                Me.power = CInt(Fix(cnt))
                If 100 < Me.power Then
                    Me.power = 0
                    Exit While
                End If
                Current.Renderer.RefreshScreen()
                Current.Wait(10)
            End While

            Current.Renderer.RemoveRenderer(Me)
            RemoveHandler Current.Form.KeyDown, AddressOf Me.KeyDown

            'BigMsg消す。
            Current.Fight.BigMsg = ""
            'Me.power >= 100としていたが，先に勝負が着くためにバグてた。

            With Current
                ' Enemy MV 30 and hero MV 10 require power of at least 20. When the enemy is no
                ' faster, the difference is zero or less and even a missed gauge at 0 escapes.
                If .Fight.Enemy.MV - .Hero.MV <= Me.power Then
                    .Fight.FightInfo = .Hero.Name & "は逃げ出した！"
                    ' Sound is stopped only on success, since Fire then leaves the fight.
                    .Audio.Stop()
                    .Renderer.RefreshScreen()
                    .Wait(1000)
                    Me._succeeded = True
                Else
                    .Fight.FightInfo = "敵に退路をふさがれた！"
                    .Renderer.RefreshScreen()
                    .Wait(1000)
                    Me._succeeded = False
                End If
            End With
        End Sub

        Private Sub KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            If e.KeyCode = Keys.Space Then
                Me.hit = True
            End If
        End Sub

        'この際だから，Rendererに渡すようにしてしまえ。
        Private Sub IAdditionalRenderer_Render(ByVal g As System.Drawing.Graphics) Implements IAdditionalRenderer.Render
            g.DrawRectangle(Pens.Gray, New Rectangle(208, 164, 204, 24))
            g.FillRectangle(Brushes.SkyBlue, New Rectangle(209, 165, power * 202 \ 100, 22))
        End Sub

    End Class

    Private Class ToolManager
        Private index As Integer = 0
        Private done As Boolean = False
        ''' <summary>
        ''' Index into Hero.Tools chosen in the item list; that list was rebuilt from the same
        ''' collection at its reset.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            Me.index = index
        End Sub

        Public ReadOnly Property HasDone() As Boolean
            Get
                Return Me.done
            End Get
        End Property

        Public Sub DoMotion()
            Current.Fight.BigMsg = ""

            Dim tool As Item = Current.Hero.Tools(Me.index)
            If TypeOf tool Is LPHealer Then
                With Current
                    ' A healer adds its Recovery to LP and is then removed from the tools.
                    .Hero.LP += DirectCast(tool, LPHealer).Recovery
                    .Fight.FightInfo = "LPがさも不自然に回復した！"
                    .Hero.Tools.RemoveAt(Me.index)
                    Me.done = True
                End With
            ElseIf TypeOf tool Is Bomb Then
                Dim theBomb As Bomb = DirectCast(tool, Bomb)
                With Current
                    ' Accidentality acts as a percentage of misfires: with 10, draws 10 to 99 hit,
                    ' 90 in 100.
                    If (New Random).Next(0, 100) >= theBomb.Accidentality Then
                        .Fight.Enemy.LP -= theBomb.Damage * (New Random).Next(95, 105) \ 100
                        Current.Renderer.DoAnimation(New String() {"FL 100", "DE 5, 0, 0", "SE 0", "WT 1000"})
                        ' The enemy loses a randomised amount, but the message shows the bomb's
                        ' base Damage.
                        .Fight.FightInfo = String.Format("敵に{0}のダメージを与えたかもしれない！", theBomb.Damage)
                    Else
                        ' On a misfire the hero takes the full base Damage; the bomb is used up
                        ' either way.
                        .Hero.LP -= theBomb.Damage
                        Current.Renderer.DoAnimation(New String() {"DH 5, 0, 0"})
                        .Fight.FightInfo = "暴発した！"
                    End If
                    .Hero.Tools.RemoveAt(Me.index)
                    Me.done = True
                End With
            Else
                ' Other item types stay in the list and HasDone stays False, so the hero chooses
                ' again.
                Current.Fight.FightInfo = "それを使っている場合ではありません。"
                Me.done = False
            End If

            ' Every branch ends by showing its message for one second.
            Current.Renderer.RefreshScreen()
            Current.Wait(1000)
        End Sub
    End Class

    Private Class EnemyAttackManager
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Cleared when Space is pressed outside the window and set again when it is released, so a
        ''' key held or pressed early must be let go and pressed again inside the window.
        ''' </summary>
        Private inputIsValid As Boolean = True
        Private inputting As Boolean = False
        Private hit As Boolean = False
        Public Sub DoMotion()
            With Current
                .Fight.FightInfo = "敵の攻撃！"
                .Renderer.RefreshScreen()

                'SpaceKeyが押されたときに，hit = True
                'KeyUp時に合図（？）を送る？
                'そんなことしないでも，ずっと検証してりゃいいんじゃね？
                AddHandler .Form.KeyDown, AddressOf Me.KeyDown
                AddHandler .Form.KeyUp, AddressOf Me.KeyUp

                ' Space pressed during this one-second lead-in only cancels the counter chance.
                .Wait(1000)

                ' The counter window lasts 50 ms; only a valid Space press during it sets hit.
                Me.inputting = True
                .Wait(50)
                Me.inputting = False

                ' After removal, later presses have no effect on this attack.
                RemoveHandler .Form.KeyDown, AddressOf Me.KeyDown
                RemoveHandler .Form.KeyUp, AddressOf Me.KeyUp
            End With

            If Not Me.hit Then
                ' Next(0, 10) gives 0 to 9, so nine times in ten a normal blow and on 0 a heavy
                ' blow.
                If (New Random).Next(0, 10) > 0 Then
                    With Current
                        .Renderer.DoAnimation(New String() {"HM 3", "DH 3, 0, 0", "SE 1", "WT 500"})

                        ' Enemy OP 30 against hero DP 20 gives 30 - 15 = 15, then 14 or 15 after
                        ' the random factor.
                        Dim damage As Integer = Math.Max(0, .Fight.Enemy.OP - .Hero.DP * 3 \ 4)
                        damage = damage * (New Random).Next(95, 105) \ 100
                        .Hero.LP -= damage
                        .Fight.FightInfo = String.Format("{0}のダメージを受けた！", damage)
                        .Renderer.RefreshScreen()
                        .Wait(1000)
                    End With
                Else
                    With Current
                        .Renderer.DoAnimation(New String() {"FL 300", "HM 4", "DH 1, 0, 0", "SE 1", "WT 500"})

                        ' The heavy blow ignores the hero's DP entirely.
                        Dim damage As Integer = .Fight.Enemy.OP
                        damage = damage * (New Random).Next(95, 105) \ 100
                        .Hero.LP -= damage
                        .Fight.FightInfo = String.Format("敵の渾身の一撃！ {0}のダメージを受けた！", damage)
                        .Renderer.RefreshScreen()
                        .Wait(1000)
                    End With
                End If
            Else
                With Current
                    .Renderer.DoAnimation(New String() {"HM 3", "WT 300", "FL 300", "HM 5", "WT 100", "HM 0", "WT 100", "HM 1", "DE 3, 0, 0", "SE 1", "WT 500"})
                    ' A counter uses the hero's OP against the enemy's DP, and the hero takes no
                    ' damage this turn.
                    Dim damage As Integer = Math.Max(0, .Hero.OP - .Fight.Enemy.DP * 3 \ 4)
                    damage = damage * (New Random).Next(95, 105) \ 100
                    .Fight.Enemy.LP -= damage
                    .Fight.FightInfo = String.Format("カウンターアタック！　敵に{0}のダメージ！", damage)
                    .Renderer.RefreshScreen()
                    .Wait(1000)
                End With
            End If
        End Sub

        ''' <summary>
        ''' Space in the window scores only if it is valid; Space outside the window spoils validity
        ''' until KeyUp.
        ''' </summary>
        Private Sub KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            If e.KeyCode = Keys.Space Then
                If Me.inputting Then
                    If Me.inputIsValid Then
                        Me.hit = True
                    End If
                Else
                    Me.inputIsValid = False
                End If
            End If
        End Sub

        Private Sub KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            If e.KeyCode = Keys.Space Then
                Me.inputIsValid = True
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Values equal the positions of the command menu entries.
    ''' </summary>
    Private Enum HeroCommand As Integer
        Normal = 0
        Tech = 1
        Escape = 2
        Tool = 3
    End Enum

End Class
