Imports GameLib
Imports System.Collections.Specialized
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Both devices are optional. If either fails to start, its field stays Nothing and the related
''' calls do nothing.
''' </summary>
Public Class AudioPlayer
    Implements IDisposable

    ' Name of music when playing the game in town.
    Public Const BGMNameInTown As String = "Town"
    ' Name of music when playing the game in dungeon.
    Public Const BGMNameInDungeon As String = "Dungeon"
    ' Name of music when playing the game while fighting against enemy.
    Public Const BGMNameInNormalFight As String = "NormalFight"
    ' Name of music when playing the game while fighting against boss.
    Public Const BGMNameInNormalBoss As String = "NormalBoss"
    ' Name of music when playing the game while fighting againist final boss.
    Public Const BGMNameInFinalBoss As String = "FinalBoss"
    ' Name of music when playing the game in the ending scene.
    Public Const BGMNameInEnding As String = "Ending"

#Region "Dispose Pattern"
    Private disposed As Boolean = False

    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' Release the managed resources.
                If Not (Me.sounds Is Nothing) Then
                    For Each s As OneShotSound In Me.sounds
                        If Not (s Is Nothing) Then
                            s.Dispose()
                        End If
                    Next
                    Me.sounds = Nothing
                End If
                If Not (Me.bgm Is Nothing) Then
                    Me.bgm.Dispose()
                    Me.bgm = Nothing
                End If
                If Not (Me.audioDev Is Nothing) Then
                    Me.audioDev.Dispose()
                    Me.audioDev = Nothing
                End If
            End If
        End If
        ' The flag is set on every call, so repeated Dispose calls do nothing.
        Me.disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    Public Sub New()
        ' A failure to open the audio device is swallowed; sound effects are then silently
        ' skipped.
        Try
            audioDev = New GameLib.AudioDevice()
        Catch ex As Exception
        End Try
        If Not (Me.audioDev Is Nothing) Then
            ' One "<Name>.wav" is loaded per SoundEffect name. GetNames is ordered by value,
            ' and Play indexes by value, so the enum values must run 0, 1, 2 and so on without
            ' gaps.
            Dim effectNames As String() = [Enum].GetNames(GetType(SoundEffect))
            Me.sounds = New OneShotSound(effectNames.Length - 1) {}
            For i As Integer = 0 To Me.sounds.Length - 1
                Me.sounds(i) = audioDev.CreateOneShotSound(effectNames(i) + ".wav")
            Next
        End If

        Try
            Me.bgm = New GameLib.MIDIDevice()
            ' If port setup fails, the half-created device is disposed so bgm is left as
            ' Nothing.
            Me.bgm.SetupPort(GameLib.MIDIPortFeatures.Renderer)
        Catch ex As Exception
            If Not (Me.bgm Is Nothing) Then
                Me.bgm.Dispose()
                Me.bgm = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Play the sound effect.
    ''' </summary>
    ''' <param name="effect">the sound effect</param>
    Public Sub Play(ByVal effect As SoundEffect)
        If Not (Me.audioDev Is Nothing) Then
            Me.audioDev.Play(Me.sounds(effect))
        End If
    End Sub

    ''' <summary>
    ''' Get the current music name.
    ''' </summary>
    ReadOnly Property CurrentMusicName() As String
        Get
            Return Me._currentMusicName
        End Get
    End Property
    Private _currentMusicName As String = ""

    ''' <summary>
    ''' Play back the music.
    ''' </summary>
    ''' <param name="musicName">name of the music to be played back</param>
    Public Sub Play(ByVal musicName As String)
        If Not (Me.bgm Is Nothing) Then
            ' A null or empty name stops the music.
            If musicName IsNot Nothing AndAlso musicName <> "" Then
                ' Asking for the music already playing does not restart it.
                If Me._currentMusicName <> musicName Then
                    ' Entries read "file,times,fade". An unknown name gets Nothing from
                    ' StringDictionary and throws, and fewer than three fields also throws.
                    Dim fields As String() = Me.bgmData(musicName).Split(New Char() {","c})
                    Dim filePath As String = fields(0).Trim()
                    Dim times As Integer = Integer.Parse(fields(1).Trim())
                    Dim fade As Integer = Integer.Parse(fields(2).Trim())
                    Me.bgm.Stop()
                    Me.bgm.Play(filePath, times, fade)

                    ' The name is recorded only after Play returned without throwing.
                    Me._currentMusicName = musicName
                End If
            Else
                Me.Stop()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stop playing the music.
    ''' </summary>
    Public Sub [Stop]()
        If Not (Me.bgm Is Nothing) Then
            Me.bgm.Stop()
        End If
        Me._currentMusicName = ""
    End Sub

    ''' <summary>
    ''' Check whether the music is playing or not.
    ''' </summary>
    ''' <returns>true if the music is playing, otherwise false</returns>
    Public Function IsPlayingBGM() As Boolean
        Return Not (Me.bgm Is Nothing) AndAlso Me.bgm.IsPlaying()
    End Function

    Private sounds As OneShotSound()
    ''' <summary>
    ''' MIDI device for playing the music.
    ''' </summary>
    Private bgm As GameLib.MIDIDevice
    ''' <summary>
    ''' Sound library for playing the sound effect.
    ''' </summary>
    Private audioDev As GameLib.AudioDevice
    ''' <summary>
    ''' Dictionary of the music.
    ''' </summary>
    Private bgmData As New StringDictionary

    ''' <summary>
    ''' Load the configuration of each music.
    ''' </summary>
    ''' <param name="filePath">the path of configuration file</param>
    Public Sub LoadBGMConfig(ByVal filePath As String)
        Using theStream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
            LoadBGMConfig(theStream)
        End Using
    End Sub
    ''' <summary>
    ''' Load the configuration of each music.
    ''' </summary>
    ''' <param name="theStream">data stream of configuration file</param>
    Public Sub LoadBGMConfig(ByVal theStream As Stream)
        Using rd As New StreamReader(theStream, Util.GetINIStreamEncoding())
            Dim line As String = rd.ReadLine()
            Do While line IsNot Nothing
                ' Lines are trimmed before the '#' test, so indented comments are skipped too.
                line = line.Trim()
                If line.StartsWith("#") = False Then
                    ' The greedy first group splits at the last '='. Keys are case-insensitive
                    ' in StringDictionary, and a duplicate key makes Add throw
                    ' ArgumentException.
                    Dim m As Match = Regex.Match(line, "(.+)=(.+)")
                    If m.Success Then
                        Me.bgmData.Add(m.Groups(1).Value.Trim(), m.Groups(2).Value)
                    End If
                End If
                line = rd.ReadLine()
            Loop
        End Using
    End Sub

End Class
