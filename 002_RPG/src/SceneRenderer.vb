' Draws the game's 640x480 scene through a GraphicDevice using two render targets: frames are
' composed in workBuffer, which is the device's default destination with the map-chip texture as
' source, copied whole to backBuffer by FlipToBackBuffer, and shown by FlipToScreen presenting
' backBuffer. Outside fights, Render tiles area chips and actors around the hero. During fights it
' draws the hero, the enemy and the registered additional renderers as RenderedObjectInFight
' selects. Scripted effects (DoAnimation, fades, flashes, messages, game-over and ending) clear
' allowRefreshing while they run, so RefreshScreen only re-presents backBuffer instead of
' re-rendering over them. Effects that unprepare the texture or retarget the device restore
' workBuffer and the texture afterwards, because the normal drawing paths assume that state.
Imports GameLib
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Text.RegularExpressions

''' <summary>
''' シーンを描画するクラスです。
''' </summary>
Public NotInheritable Class SceneRenderer
    Implements IDisposable

    ''' <summary>
    ''' 最終出力するためのバックバッファ
    ''' </summary>
    Private backBuffer As RenderTarget

    ''' <summary>
    ''' 描画作業用のバッファ
    ''' </summary>
    Private workBuffer As RenderTarget

    ''' <summary>
    ''' マップチップ画像を表すテクスチャ
    ''' </summary>
    Private texture As Texture

    ''' <summary>
    ''' Holds IAdditionalRenderer objects that draw with GDI+ on workBuffer, in registration order,
    ''' during fights when the Others bit is set. ArrayList allows duplicates, so adding the same
    ''' renderer twice draws it twice, and Remove drops only the first matching entry and does
    ''' nothing if the renderer is absent.
    ''' </summary>
    Private additionalRenderer As New ArrayList

    Public Sub AddRenderer(ByVal renderer As IAdditionalRenderer)
        additionalRenderer.Add(renderer)
    End Sub

    Public Sub RemoveRenderer(ByVal renderer As IAdditionalRenderer)
        additionalRenderer.Remove(renderer)
    End Sub

    ''' <summary>
    ''' 既に破棄されているかどうかを表す値
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' オブジェクトが既に破棄されているかどうかを表す値を取得します。
    ''' </summary>
    ''' <value>既に破棄されている場合は true を返し、
    ''' それ以外の場合は false を返します。</value>
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return Me.disposed
        End Get
    End Property

    ''' <summary>
    ''' 描画デバイス
    ''' </summary>
    Private graphicsDev As GraphicDevice = Nothing

    ''' <summary>
    ''' スクリーンの描画先を設定します。
    ''' </summary>
    ''' <param name="Value">描画先のウィンドウかフォーム。</param>
    Public Sub SetTargetWindow(ByVal Value As Control)
        ' graphicsDev is set to Nothing by Dispose, so calling this after disposal throws
        ' NullReferenceException.
        Me.graphicsDev.SetPresentTarget(Value)
    End Sub

    ''' <summary>
    ''' シーンレンダラーの新しいインスタンスを作成します。
    ''' </summary>
    Public Sub New()
        ' Both targets are a fixed 640x480, and FadeOut and FadeIn hard-code that size in their
        ' column loops.
        Me.graphicsDev = New GraphicDevice
        Me.backBuffer = Me.graphicsDev.CreateRenderTarget(640, 480)
        Me.workBuffer = Me.graphicsDev.CreateRenderTarget(640, 480)
        Me.texture = Me.graphicsDev.CreateTexture("MapChip.bmp", Color.White)
        ' Leaves the device drawing into workBuffer from the map-chip texture. TileBlt, RenderHero
        ' and RenderEnemy rely on this state without setting it, and every effect that changes it
        ' restores it.
        Me.graphicsDev.SetDestination(Me.workBuffer)
        Me.graphicsDev.PrepareSource(Me.texture)
    End Sub

    ''' <summary>
    ''' このオブジェクトが使用しているリソースを解放します。
    ''' </summary>
    ''' <param name="disposing">マネージドリソースとアンマネージドリソースの
    ''' 両方を解放する場合は True を設定してください。</param>
    Private Sub Dispose(ByVal disposing As Boolean)
        ' Runs the release work only once. A call with disposing False frees nothing but still
        ' marks the object disposed.
        If Not Me.IsDisposed Then
            If disposing Then
                If Not Me.texture Is Nothing Then
                    ' The texture is detached from the device before it is disposed, and the
                    ' device is released last because the texture and both targets were created
                    ' from it.
                    Me.graphicsDev.UnprepareSource()
                    Me.texture.Dispose()
                    Me.texture = Nothing
                End If
                If Not Me.workBuffer Is Nothing Then
                    Me.workBuffer.Dispose()
                    Me.workBuffer = Nothing
                End If
                If Not Me.backBuffer Is Nothing Then
                    Me.backBuffer.Dispose()
                    Me.backBuffer = Nothing
                End If
                If Not Me.graphicsDev Is Nothing Then
                    Me.graphicsDev.Dispose()
                    Me.graphicsDev = Nothing
                End If
            End If
        End If
        Me.disposed = True
    End Sub

    ''' <summary>
    ''' このオブジェクトが使用しているリソースを解放します。
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' 指示された範囲をタイリングしてブリットします。
    ''' </summary>
    ''' <param name="src">転送元の矩形座標。</param>
    ''' <param name="bounds">転送先の矩形座標。</param>
    Private Sub TileBlt(ByVal src As Rectangle, ByVal bounds As Rectangle)
        ' Repeats one source cell over bounds in 32-pixel steps and trims the last column and row
        ' to the remainder. For example, with bounds (0,0,80,40), dw is 16 and dh is 8. The row
        ' loop runs only for y=0 and draws full tiles at x=0 and x=32, then a 16-wide piece at
        ' x=64. The dh branch then draws 32x8 pieces at x=0 and x=32 and a 16x8 corner at x=64. A
        ' zero width or height draws nothing.
        Dim screen As Rectangle = New Rectangle(Point.Empty, Me.workBuffer.GetSize())
        Dim dest As Rectangle = New Rectangle(bounds.X, bounds.Y, 32, 32)
        Dim dw As Integer = bounds.Width Mod 32
        Dim dh As Integer = bounds.Height Mod 32
        Dim x As Integer, y As Integer
        Me.graphicsDev.BeginScene()
        ' The loop variables only count iterations; dest carries the actual position and is
        ' advanced by Offset.
        For y = bounds.Top To bounds.Bottom - dh - 1 Step 32
            For x = bounds.Left To bounds.Right - dw - 1 Step 32
                ' Tiles that fall entirely outside the 640x480 target are skipped, so large map
                ' areas cost only their visible tiles.
                If screen.IntersectsWith(dest) Then
                    Me.graphicsDev.Render(dest, src)
                End If
                dest.Offset(32, 0)
            Next
            If dw Then
                ' A partial tile narrows src and dest together, so it takes the left part of the
                ' source cell at the same scale. The widths are then put back to 32 for the next
                ' row.
                src.Width = dw
                dest.Width = dw
                If screen.IntersectsWith(dest) Then
                    Me.graphicsDev.Render(dest, src)
                End If
                dest.Width = 32
                src.Width = 32
            End If
            dest.X = bounds.X
            dest.Offset(0, 32)
        Next
        If dh Then
            ' Height is narrowed for the whole last row and is not restored, because nothing draws
            ' after this branch.
            src.Height = dh
            dest.Height = dh
            For x = bounds.Left To bounds.Right - dw - 1 Step 32
                If screen.IntersectsWith(dest) Then
                    Me.graphicsDev.Render(dest, src)
                End If
                dest.Offset(32, 0)
            Next
            If dw Then
                src.Width = dw
                dest.Width = dw
                If screen.IntersectsWith(dest) Then
                    Me.graphicsDev.Render(dest, src)
                End If
            End If
        End If
        Me.graphicsDev.EndScene()
    End Sub

    ''' <summary>
    ''' 描画します。受け持つ範囲はskinのboundsプロパティを参照してください。
    ''' </summary>
    Private Sub Render()
        ' Clears to black on every frame, so map space with no chip, and everything in a fight
        ' except what is drawn below, stays black.
        Me.graphicsDev.Fill(Me.workBuffer, Color.Black)

        If Not Instances.Current.IsFighting Then
            ' 背景描画
            Dim screen As Rectangle = New Rectangle(Point.Empty, Me.workBuffer.GetSize())
            Dim backs() As Area.AreaData = Instances.Current.CurrentArea.GetData()
            For Each chip As Area.AreaData In backs
                Dim bounds As Rectangle = chip.Bounds
                ' Shifts world coordinates so the hero's X lands at the horizontal center and the
                ' hero's Y+16 at the vertical center. For example, with the hero at (1000,500) the
                ' offset is (-680,-276), so a chip at (1000,500) is drawn at (320,224).
                bounds.Offset(0 - Instances.Current.Hero.Bounds.X + (screen.Width \ 2), 0 - (Instances.Current.Hero.Bounds.Y + 16) + (screen.Height \ 2))
                ' The texture has 16 cells per row. Chip 35, for example, maps to the source cell
                ' at (96,64).
                Me.TileBlt(New Rectangle((chip.ChipNumber Mod 16) * 32, (chip.ChipNumber \ 16) * 32, 32, 32), bounds)
            Next

            ' アクター描画
            Dim actors() As Actor = Instances.Current.CurrentArea.GetActors()
            For Each actor As Actor In actors
                Dim bounds As Rectangle = actor.Bounds
                bounds.Offset(0 - Instances.Current.Hero.Bounds.X + (screen.Width \ 2), 0 - (Instances.Current.Hero.Bounds.Y + 16) + (screen.Height \ 2))
                ' Each actor is drawn after all background chips, so actors always appear on top
                ' of the map.
                TileBlt(actor.GetSkinBounds(), bounds)
            Next
        Else
            ' Each kind of object is tested as its own bit, so any combination of hero, enemy and
            ' others can be shown.
            If (Me.RenderedObjectInFight And VisibilityInFight.Hero) <> 0 Then
                Me.RenderHero(HeroMotion.Normal)
            End If
            If (Me.RenderedObjectInFight And VisibilityInFight.Enemy) <> 0 Then
                Me.RenderEnemy()
            End If
            If (Me.RenderedObjectInFight And VisibilityInFight.Others) <> 0 Then
                ' Additional renderers draw through GDI+ rather than the device, and the Graphics
                ' is released once after all of them have drawn.
                Dim graphics As Graphics = Me.workBuffer.GetGraphics()
                Dim ar As IAdditionalRenderer
                For Each ar In Me.additionalRenderer
                    ar.Render(graphics)
                Next
                Me.workBuffer.ReleaseGraphics(graphics)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 戦闘中、画面に描き出すことができるオブジェクトの種類。
    ''' </summary>
    Public Enum VisibilityInFight
        ''' <summary>
        ''' Flag values that combine with Or. NoEnemy is 5 and Everything is 7.
        ''' </summary>
        [Nothing] = &H0
        Hero = &H1
        Enemy = &H2
        Others = &H4
        NoEnemy = Hero Or Others
        Everything = Hero Or Enemy Or Others
    End Enum

    ''' <summary>
    ''' 戦闘中、画面に描き出すことができるオブジェクトの種類を取得または設定します。
    ''' </summary>
    ''' <value>オブジェクトの種類。</value>
    Public Property RenderedObjectInFight() As VisibilityInFight
        Get
            Return Me._visibilityInFight
        End Get
        Set(ByVal Value As VisibilityInFight)
            Me._visibilityInFight = Value
        End Set
    End Property

    ''' <summary>
    ''' 主人公のスキンを可視化する場所を表す矩形座標。
    ''' </summary>
    Private ReadOnly heroBounds As Rectangle = New Rectangle(80, 256, 64, 64)

    ''' <summary>
    ''' The numeric value is the column index on texture row y=160 that RenderHero reads. For
    ''' example, Guard (3) takes the source x of 192.
    ''' </summary>
    Public Enum HeroMotion
        Normal = 0
        EndSwing = 1
        Down = 2
        Guard = 3
        Blowing = 4
        BeginSwing = 5
    End Enum

    Private Sub RenderHero(ByVal motion As HeroMotion)
        Me.graphicsDev.BeginScene()
        ' The hero is always drawn into the fixed 64x64 box at (80,256), whatever the motion.
        Me.graphicsDev.Render(Me.heroBounds, New Rectangle(64 * motion, 160, 64, 64))
        Me.graphicsDev.EndScene()
    End Sub

    ''' <summary>
    ''' Fixed 128x128 destination for the enemy. DoAnimation's DE command offsets a copy of it
    ''' rather than the field itself.
    ''' </summary>
    Private ReadOnly enemyBounds As Rectangle = New Rectangle(400, 192, 128, 128)

    Private _enemyVisible As Boolean = False

    Public Property EnemyVisible() As Boolean
        Get
            Return Me._enemyVisible
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Private Sub RenderEnemy()
        Me.graphicsDev.BeginScene()
        ' The source rectangle comes from the current fight's enemy, so this only runs while
        ' Instances.Current.Fight is set, which Render guarantees by checking IsFighting.
        Me.graphicsDev.Render(Me.enemyBounds, Instances.Current.Fight.Enemy.GetSkinBounds())
        Me.graphicsDev.EndScene()
    End Sub

    ''' <summary>
    ''' While False, RefreshScreen skips Render and FlipToBackBuffer and only re-presents
    ''' backBuffer, so periodic refreshes do not overwrite effect frames. Each effect sets it back
    ''' to True when it finishes normally.
    ''' </summary>
    Private allowRefreshing As Boolean = True

    ''' <summary>
    ''' Runs one script command per string. Each command is two word characters, whitespace, then
    ''' comma-separated integers with all whitespace stripped. For example, "de 3, -8, 0" gives
    ''' c="de", which ToUpper turns into DE, and p={"3","-8","0"}. A string that does not match
    ''' leaves c empty, matches no case, and still presents. Too few parameters throw
    ''' IndexOutOfRangeException, and non-numeric ones throw FormatException.
    ''' </summary>
    Public Sub DoAnimation(ByVal motions() As String)
        allowRefreshing = False
        For Each motion As String In motions
            Dim c As String = ""
            Dim p() As String = New String() {}
            Dim m As Match = Regex.Match(motion.Trim(), "(\w\w)\s(.*)")
            If m.Success Then
                c = m.Groups(1).Value
                p = Regex.Replace(m.Groups(2).Value, "\s", "").Split(New Char() {","c})
            End If
            m = Nothing

            Select Case c.ToUpper()
                Case "FL"   ' フラッシュ
                    ' Fills backBuffer directly and leaves workBuffer untouched, so the next
                    ' FlipToBackBuffer brings the composed frame back.
                    Me.graphicsDev.Fill(backBuffer, Color.White)
                    Me.FlipToScreen()
                    Instances.Current.Wait(Integer.Parse(p(0)))
                Case "FC"   ' フェードクロス
                    Dim r As Integer = Integer.Parse(p(1))
                    Dim g As Integer = Integer.Parse(p(2))
                    Dim b As Integer = Integer.Parse(p(3))
                    ' p(0) is the wait and p(1) to p(3) are the colour. Color.FromArgb throws
                    ' ArgumentException for values outside 0 to 255.
                    Me.graphicsDev.Fill(Me.backBuffer, Color.FromArgb(r, g, b))
                    Me.FlipToScreen()
                    Instances.Current.Wait(Integer.Parse(p(0)))
                Case "WT"   ' ウェイト
                    Instances.Current.Wait(Integer.Parse(p(0)))
                Case "DE"   ' 敵の描画
                    Dim n As Integer = Integer.Parse(p(0))
                    Dim x As Integer = Integer.Parse(p(1))
                    Dim y As Integer = Integer.Parse(p(2))
                    ' Drawing goes over whatever workBuffer already holds, because nothing clears
                    ' it between commands. Successive DE, DH, AH, CF and LN commands therefore
                    ' build on each other. The source is the 64x64 cell n on row y=32; for
                    ' example, n=2 reads from (128,32).
                    Dim de As Rectangle = Me.enemyBounds
                    de.Offset(x, y)
                    Dim de2 As Rectangle = New Rectangle(n * 64, 32, 64, 64)
                    Me.graphicsDev.BeginScene()
                    Me.graphicsDev.Render(de, de2)
                    Me.graphicsDev.EndScene()
                    Me.FlipToBackBuffer()
                Case "DH"   ' 主人公の描画
                    Dim n As Integer = Integer.Parse(p(0))
                    Dim x As Integer = Integer.Parse(p(1))
                    Dim y As Integer = Integer.Parse(p(2))
                    Dim dh As Rectangle = Me.heroBounds
                    dh.Offset(x, y)
                    ' Starts at the cell's right edge with a width of -64, so it covers the same
                    ' 64 columns as cell n but in right-to-left order.
                    Dim dh2 As Rectangle = New Rectangle(n * 64 + 63, 32, -64, 64)
                    Me.graphicsDev.BeginScene()
                    Me.graphicsDev.Render(dh, dh2)
                    Me.graphicsDev.EndScene()
                    Me.FlipToBackBuffer()
                Case "HM"   ' 主人公の描画(モーション)
                    ' テクスチャドロップ
                    Me.graphicsDev.UnprepareSource()
                    Me.graphicsDev.BeginScene()
                    ' 変調色を黒にすることでRed、Green、Blueを書き込まない
                    Dim old As Color = Me.graphicsDev.SetModulator(Color.Black)
                    ' Runs with the texture detached, so only the modulator affects this pass over
                    ' the hero box.
                    Me.graphicsDev.Render(Me.heroBounds)
                    Me.graphicsDev.SetModulator(old)
                    Me.graphicsDev.EndScene()
                    ' テクスチャリロード
                    Me.graphicsDev.PrepareSource(Me.texture)
                    Me.RenderHero(Integer.Parse(p(0)))
                    Me.FlipToBackBuffer()
                Case "SE"   ' サウンドエフェクト
                    ' p(0) is cast directly to SoundEffect, so the script uses the enum's numeric
                    ' values.
                    Instances.Current.Audio.Play(CType(Integer.Parse(p(0)), SoundEffect))
                Case "AH"   ' 加算ブリット
                    Dim kind As Integer = Integer.Parse(p(0))
                    Dim x As Integer = Integer.Parse(p(1))
                    Dim y As Integer = Integer.Parse(p(2))
                    Dim mode As Integer = Integer.Parse(p(3))
                    Me.graphicsDev.BeginScene()
                    If mode = 0 Then
                        ' Uses absolute workBuffer coordinates and the hero motion row (y=160).
                        ' Mode 0 reads the cell in normal order; any other mode reads it from its
                        ' right edge with a negative width, like DH.
                        Me.graphicsDev.Render(New Rectangle(x, y, 64, 64), New Rectangle(64 * kind, 160, 64, 64))
                    Else
                        Me.graphicsDev.Render(New Rectangle(x, y, 64, 64), New Rectangle(64 * kind + 63, 160, -64, 64))
                    End If
                    Me.graphicsDev.EndScene()
                    Me.FlipToBackBuffer()
                Case "CF"   ' カラーフィルター
                    Dim x As Integer = Integer.Parse(p(0))
                    Dim y As Integer = Integer.Parse(p(1))
                    Dim w As Integer = Integer.Parse(p(2))
                    Dim h As Integer = Integer.Parse(p(3))
                    Dim r As Integer = Integer.Parse(p(4))
                    Dim g As Integer = Integer.Parse(p(5))
                    Dim b As Integer = Integer.Parse(p(6))
                    Me.graphicsDev.UnprepareSource()
                    Me.graphicsDev.BeginScene()
                    ' Fills the given rectangle with no texture, tinted by an opaque modulator.
                    ' The previous modulator is restored so later draws are not tinted.
                    Dim old As Color = Me.graphicsDev.SetModulator(Color.FromArgb(255, r, g, b))
                    Me.graphicsDev.Render(New Rectangle(x, y, w, h))
                    Me.graphicsDev.SetModulator(old)
                    Me.graphicsDev.EndScene()
                    Me.graphicsDev.PrepareSource(Me.texture)
                    Me.FlipToBackBuffer()
                Case "LN"   ' 直線
                    Dim x1 As Integer = Integer.Parse(p(0))
                    Dim y1 As Integer = Integer.Parse(p(1))
                    Dim x2 As Integer = Integer.Parse(p(2))
                    Dim y2 As Integer = Integer.Parse(p(3))
                    Dim r As Integer = Integer.Parse(p(4))
                    Dim g As Integer = Integer.Parse(p(5))
                    Dim b As Integer = Integer.Parse(p(6))
                    Dim graphics As Graphics = Me.workBuffer.GetGraphics()
                    ' Draws a one-pixel GDI+ line on workBuffer, and both the pen and the Graphics
                    ' are released straight away.
                    Dim pen As Pen = New Pen(Color.FromArgb(r, g, b))
                    graphics.DrawLine(pen, x1, y1, x2, y2)
                    pen.Dispose()
                    Me.workBuffer.ReleaseGraphics(graphics)
                    Me.FlipToBackBuffer()
            End Select

            ' Every command ends by presenting backBuffer, so FL and FC present twice and WT and
            ' SE re-present the current frame.
            Me.FlipToScreen()
        Next

        Me.allowRefreshing = True
    End Sub

    Private Sub FlipToBackBuffer()
        ' Copies the whole workBuffer onto backBuffer at the origin, and is the only way composed
        ' frames reach backBuffer.
        Me.graphicsDev.Blt(Me.backBuffer, Point.Empty, workBuffer)
    End Sub

    Private Sub FlipToScreen()
        Me.graphicsDev.Present(Me.backBuffer)
    End Sub

    ''' <summary>
    ''' スクリーンのリフレッシュをします。
    ''' </summary>
    Public Sub RefreshScreen()
        If allowRefreshing Then
            Me.Render()
            Me.FlipToBackBuffer()
        End If
        ' Presents even while refreshing is suppressed, so a running effect's last frame stays on
        ' screen.
        Me.FlipToScreen()
    End Sub

    ''' <summary>
    ''' フェードアウトするときに使用
    ''' </summary>
    Public Sub FadeOut()
        Me.allowRefreshing = False
        ' Shows the current scene first, then blacks workBuffer so it can serve as the source of
        ' black columns.
        Me.Render()
        Me.FlipToBackBuffer()
        Me.FlipToScreen()
        Me.graphicsDev.Fill(Me.workBuffer, Color.Black)
        Dim r As Rectangle = New Rectangle(0, 0, 1, 480)
        Dim sr As Rectangle = New Rectangle(0, 0, 1, 480)
        ' In step i, one-pixel columns i, i+32, ..., i+608 (20 columns) are copied from black
        ' workBuffer onto backBuffer. For example, i=5 covers columns 5, 37, ..., 613, and after
        ' 32 steps all 640 columns are black.
        For i As Integer = 0 To 31
            r.X = i : sr.X = i
            For j As Integer = 0 To 639 Step 32
                Me.graphicsDev.Blt(backBuffer, r.Location, Me.workBuffer, sr)
                r.Offset(32, 0)
                sr.Offset(32, 0)
            Next
            Me.FlipToScreen()
            Instances.Current.Wait(30)
        Next
        Me.allowRefreshing = True
    End Sub

    ''' <summary>
    ''' フェードインした後に呼び出す
    ''' </summary>
    Public Sub FadeIn()
        Me.allowRefreshing = False
        ' Renders the new scene into workBuffer but shows only black, then reveals the scene
        ' column by column as in FadeOut, in reverse order from i=31 down to 0.
        Me.Render()
        Me.graphicsDev.Fill(Me.backBuffer, Color.Black)
        Me.FlipToScreen()
        Dim r As Rectangle = New Rectangle(0, 0, 1, 480)
        Dim sr As Rectangle = New Rectangle(0, 0, 1, 480)
        For i As Integer = 31 To 0 Step -1
            r.X = i : sr.X = i
            For j As Integer = 0 To 639 Step 32
                Me.graphicsDev.Blt(backBuffer, r.Location, Me.workBuffer, sr)
                r.Offset(32, 0)
                sr.Offset(32, 0)
            Next
            Me.FlipToScreen()
            Instances.Current.Wait(30)
        Next
        Me.allowRefreshing = True
    End Sub

    Public Sub ShowMessage(ByVal text As String, ByVal location As PointF, ByVal emSize As Single, ByVal textColor As Color, ByVal timeout As Integer)
        ' The Integer timeout is read as milliseconds.
        Me.ShowMessage(text, location, emSize, textColor, TimeSpan.FromMilliseconds(timeout))
    End Sub

    Public Sub ShowMessage(ByVal text As String, ByVal location As PointF, ByVal emSize As Single, ByVal textColor As Color, ByVal timeout As TimeSpan)
        Me.allowRefreshing = False
        ' Renders a fresh frame, so the text is drawn over the current scene and not over an older
        ' effect frame.
        Me.Render()
        Dim fnt As Font = New Font("ＭＳ Ｐゴシック", emSize, FontStyle.Bold)
        Dim brush As SolidBrush = New SolidBrush(textColor)
        Dim g As Graphics = Me.workBuffer.GetGraphics()
        g.DrawString(text, fnt, brush, location)
        Me.workBuffer.ReleaseGraphics(g)
        brush.Dispose()
        fnt.Dispose()
        Me.FlipToBackBuffer()
        Me.FlipToScreen()
        Instances.Current.Wait(timeout)
        Me.allowRefreshing = True
        ' Re-enables refreshing and re-renders, so the message disappears once the wait ends.
        Me.RefreshScreen()
    End Sub

    Public Sub RenderGameOver()
        Me.allowRefreshing = False
        Me.graphicsDev.Fill(Me.workBuffer, Color.White)
        Dim g As Graphics = Me.workBuffer.GetGraphics()
        Try
            Using fnt As Font = New Font("ＭＳ Ｐ明朝", 72, FontStyle.Bold)
                ' Draws black text on a white workBuffer. This frame is later copied to backBuffer
                ' on every fade step.
                g.DrawString("志半ばで" & vbCrLf & "息絶えた…", fnt, Brushes.Black, 48.0F, 88.0F)
            End Using
        Finally
            Me.workBuffer.ReleaseGraphics(g)
        End Try
        Try
            ' Detaches the texture and draws into backBuffer directly, so the modulated passes
            ' below affect the copied text frame.
            Me.graphicsDev.UnprepareSource()
            Me.graphicsDev.SetDestination(Me.backBuffer)
            Dim a As Integer = 255
            ' Each of the 256 frames recopies the text frame and renders with a black modulator
            ' whose alpha steps from 255 down to 0. The modulator is reset to opaque white after
            ' each pass so later draws are not tinted.
            Do While a >= 0
                Me.graphicsDev.Blt(Me.backBuffer, Point.Empty, Me.workBuffer)
                Me.graphicsDev.BeginScene()
                Me.graphicsDev.SetModulator(Color.FromArgb(a, 0, 0, 0))
                Me.graphicsDev.Render(Rectangle.Empty)
                Me.graphicsDev.SetModulator(Color.FromArgb(255, 255, 255, 255))
                Me.graphicsDev.EndScene()
                Me.FlipToScreen()
                Instances.Current.Wait(10)
                a = a - 1
            Loop
            Instances.Current.Wait(3000)

            Dim a2 As Integer = 0
            ' The same pass with a white modulator whose alpha rises from 0 to 255, one wait unit
            ' per step.
            Do While a2 <= 255
                Me.graphicsDev.Blt(Me.backBuffer, Point.Empty, Me.workBuffer)
                Me.graphicsDev.BeginScene()
                Me.graphicsDev.SetModulator(Color.FromArgb(a2, 255, 255, 255))
                Me.graphicsDev.Render(Rectangle.Empty)
                Me.graphicsDev.SetModulator(Color.FromArgb(255, 255, 255, 255))
                Me.graphicsDev.EndScene()
                Me.FlipToScreen()
                Instances.Current.Wait(1)
                a2 = a2 + 1
            Loop
            Dim a3 As Integer = 255
            Do While a3 >= 0
                ' Fills backBuffer with a gray that steps from white to black over 256 frames.
                Me.graphicsDev.Fill(Me.backBuffer, Color.FromArgb(a3, a3, a3))
                Me.FlipToScreen()
                Instances.Current.Wait(10)
                a3 = a3 - 1
            Loop
            Instances.Current.Wait(1000)
            ' Is reached only if every wait returns normally, while the Finally block below always
            ' restores the device state.
            Me.allowRefreshing = True
        Finally
            Me.graphicsDev.UnprepareSource()
            ' Puts back workBuffer as the destination and the texture as the source, which is the
            ' state Render and TileBlt expect.
            Me.graphicsDev.SetDestination(Me.workBuffer)
            Me.graphicsDev.PrepareSource(Me.texture)
        End Try
    End Sub

    Public Sub RenderEnding()
        Me.allowRefreshing = False
        Me.graphicsDev.Fill(Me.workBuffer, Color.White)
        Dim g As Graphics = Me.workBuffer.GetGraphics()
        Try
            Using fnt As Font = New Font("ＭＳ Ｐ明朝", 36, FontStyle.Bold)
                ' The hero's name is inserted into the text, and the same three fades as
                ' RenderGameOver follow.
                g.DrawString(Instances.Current.Hero.Name & "の挑戦は、" & vbCrLf & "今ここに終結した…。", fnt, Brushes.Black, 48.0F, 88.0F)
            End Using
        Finally
            Me.workBuffer.ReleaseGraphics(g)
        End Try
        Try
            Me.graphicsDev.UnprepareSource()
            Me.graphicsDev.SetDestination(Me.backBuffer)
            Dim a As Integer = 255
            Do While a >= 0
                Me.graphicsDev.Blt(Me.backBuffer, Point.Empty, Me.workBuffer)
                Me.graphicsDev.BeginScene()
                Me.graphicsDev.SetModulator(Color.FromArgb(a, 0, 0, 0))
                Me.graphicsDev.Render(Rectangle.Empty)
                Me.graphicsDev.SetModulator(Color.FromArgb(255, 255, 255, 255))
                Me.graphicsDev.EndScene()
                Me.FlipToScreen()
                Instances.Current.Wait(10)
                a = a - 1
            Loop
            Instances.Current.Wait(3000)
            Dim a2 As Integer = 0
            Do While a2 <= 255
                Me.graphicsDev.Blt(Me.backBuffer, Point.Empty, Me.workBuffer)
                Me.graphicsDev.BeginScene()
                Me.graphicsDev.SetModulator(Color.FromArgb(a2, 255, 255, 255))
                Me.graphicsDev.Render(Rectangle.Empty)
                Me.graphicsDev.SetModulator(Color.FromArgb(255, 255, 255, 255))
                Me.graphicsDev.EndScene()
                Me.FlipToScreen()
                Instances.Current.Wait(1)
                a2 = a2 + 1
            Loop
            Dim a3 As Integer = 255
            Do While a3 >= 0
                Me.graphicsDev.Fill(Me.backBuffer, Color.FromArgb(a3, a3, a3))
                Me.FlipToScreen()
                Instances.Current.Wait(10)
                a3 = a3 - 1
            Loop
            Instances.Current.Wait(3000)

            ' The ending audio starts after the fades, and the text screens follow at fixed waits.
            Instances.Current.Audio.Play("Ending")

            Instances.Current.Wait(5000)

            Dim fnt2 As Font = New Font("ＭＳ Ｐ明朝", 24, FontStyle.Bold)

            ' Each text screen is drawn on a black workBuffer, shown through backBuffer, and
            ' separated from the next by a plain black backBuffer.
            Me.graphicsDev.Fill(Me.workBuffer, Color.Black)
            g = Me.workBuffer.GetGraphics()
            g.DrawString("Realistic Vision 1.0 復刻版", fnt2, Brushes.Pink, 48.0F, 88.0F)
            Me.workBuffer.ReleaseGraphics(g)
            Me.FlipToBackBuffer()
            Me.FlipToScreen()
            Instances.Current.Wait(10000)
            Me.graphicsDev.Fill(Me.backBuffer, Color.Black)
            Me.FlipToScreen()
            Instances.Current.Wait(3000)
            Me.graphicsDev.Fill(Me.workBuffer, Color.Black)
            g = Me.workBuffer.GetGraphics()
            g.DrawString("Created by M.Pelvirix", fnt2, Brushes.Pink, 48.0F, 88.0F)
            Me.workBuffer.ReleaseGraphics(g)
            Me.FlipToBackBuffer()
            Me.FlipToScreen()
            Instances.Current.Wait(10000)

            Me.graphicsDev.Fill(Me.backBuffer, Color.Black)
            Me.FlipToScreen()
            Instances.Current.Wait(5000)
            Me.graphicsDev.Fill(Me.workBuffer, Color.Black)
            g = Me.workBuffer.GetGraphics()
            g.DrawString("Thanks for your playing!", fnt2, Brushes.Pink, 48.0F, 88.0F)
            Me.workBuffer.ReleaseGraphics(g)
            Me.FlipToBackBuffer()
            Me.FlipToScreen()
            Instances.Current.Wait(87000)
            Me.graphicsDev.Fill(Me.backBuffer, Color.Black)
            Me.FlipToScreen()
            Instances.Current.Wait(3000)
            Me.graphicsDev.Fill(Me.workBuffer, Color.Black)
            g = Me.workBuffer.GetGraphics()
            ' The last text is placed near the bottom-right corner of the 640x480 frame.
            g.DrawString("fin...", fnt2, Brushes.Pink, 560.0F, 440.0F)
            Me.workBuffer.ReleaseGraphics(g)
            Me.FlipToBackBuffer()
            Me.FlipToScreen()
            fnt2.Dispose()
            ' Waits TimeSpan.MaxValue, so the lines after it and the Finally block run only if
            ' that Wait returns or throws.
            Instances.Current.Wait(TimeSpan.MaxValue)
            Me.allowRefreshing = True
        Finally
            Me.graphicsDev.UnprepareSource()
            Me.graphicsDev.SetDestination(Me.workBuffer)
            Me.graphicsDev.PrepareSource(Me.texture)
        End Try
    End Sub

    Public Sub FlashScreen()
        ' Uses a default timeout of 100.
        Me.FlashScreen(100)
    End Sub

    Public Sub FlashScreen(ByVal timeout As Integer)
        Me.allowRefreshing = False
        ' Only backBuffer is whitened. The RefreshScreen call after the wait re-renders the scene
        ' over it.
        Me.graphicsDev.Fill(Me.backBuffer, Color.White)
        Me.FlipToScreen()
        Instances.Current.Wait(timeout)
        Me.allowRefreshing = True
        Me.RefreshScreen()
    End Sub

    ''' <summary>
    ''' Starts as Everything, so the hero, the enemy and the additional renderers are all drawn in
    ''' fights until this is changed.
    ''' </summary>
    Private _visibilityInFight As VisibilityInFight = VisibilityInFight.Everything

End Class
