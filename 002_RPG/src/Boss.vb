' Boss data is read from a line-based INI-style stream into an array of Boss objects, each adding
' a movable skin rectangle, a music name and opening and closing message lists to the stats it
' inherits from Enemy. A "[Tag]" line starts a new Boss, and later "name=value" lines set fields
' on that most recent Boss; lines starting with "#" are skipped. Clone builds a Boss with the same
' tag and then relies on the CopyTo chain, so Enemy fields are copied first and the Boss fields
' after them.
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Boss class can implement IFighter interface. Boss data are loaded from ini file.
''' </summary>
Public Class Boss
    Inherits Enemy

    ''' <summary>
    ''' The base copy runs first so the Enemy stats come along; the message lists are cloned so
    ''' adding to one boss's messages leaves the other's lists unchanged.
    ''' </summary>
    Protected Overrides Sub CopyTo(ByVal dest As Enemy)
        MyBase.CopyTo(dest)
        With DirectCast(dest, Boss)
            .skinBounds = Me.skinBounds
            ._bgmName = Me._bgmName
            .beginMsgList = DirectCast(Me.beginMsgList.Clone(), ArrayList)
            .finishMsgList = DirectCast(Me.finishMsgList.Clone(), ArrayList)
        End With
    End Sub

    ''' <summary>
    ''' The tag constructor leaves every stat at zero, so CopyTo is what gives the clone its values.
    ''' </summary>
    Public Function Clone() As Boss
        Dim result As New Boss(Me.Tag)
        Me.CopyTo(result)
        Return result
    End Function
    ''' <summary>
    ''' Get texture bounds
    ''' </summary>
    Public Overrides Function GetSkinBounds() As Rectangle
        Return Me.skinBounds
    End Function
    ''' <summary>
    ''' The default skin is a 128x128 region at the texture origin; only SKINLEFT and SKINTOP move
    ''' it, and nothing here changes its size.
    ''' </summary>
    Private skinBounds As New Rectangle(0, 0, 2 * 64, 2 * 64)

    Public Property BGMName() As String
        Get
            Return Me._bgmName
        End Get
        Set(ByVal Value As String)
            Me._bgmName = Value
        End Set
    End Property
    Private _bgmName As String = ""
    Public Function GetBeginMsgs() As String()
        Return DirectCast(beginMsgList.ToArray(GetType(String)), String())
    End Function
    Private beginMsgList As New ArrayList
    Public Function GetFinishMsgs() As String()
        Return DirectCast(finishMsgList.ToArray(GetType(String)), String())
    End Function
    Private finishMsgList As New ArrayList

    Protected Sub New(ByVal tagName As String)
        MyBase.New(tagName)
    End Sub

    ''' <summary>
    ''' Get boss data.
    ''' </summary>
    ''' <param name="filePath">Boss file name</param>
    ''' <returns>The array of boss data.</returns>
    Public Shared Function LoadData(ByVal filePath As String) As Object

        ' The Return sits inside Using, so the stream is still closed when the method exits.
        Using theStream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
            Return LoadData(theStream)
        End Using

    End Function
    Private Shared Function LoadData(ByVal theStream As Stream) As Object
        Dim buf As New ArrayList
        Dim r As Boss = Nothing
        Using rd As New StreamReader(theStream, Util.GetINIStreamEncoding)
            Dim line As String = rd.ReadLine
            Do While Not line Is Nothing
                ' Trimming before the "#" test means indented comment lines are skipped as well.
                line = line.Trim
                If line.StartsWith("#") = False Then
                    Dim m As Match
                    ' The section pattern is tried first, so "[Tag]" lines never reach key=value
                    ' parsing; \w+ limits tags to letters, digits and underscores.
                    m = Regex.Match(line, "\[(\w+)\]")
                    If m.Success Then
                        r = New Boss(m.Groups(1).Value.Trim())
                        buf.Add(r)
                    Else
                        ' The greedy first group splits at the last "=", so "BEGINMSG=a=b" gives
                        ' the name "BEGINMSG=a" and the value "b", and that line is then ignored
                        ' as an unknown key.
                        m = Regex.Match(line, "(.+)=(.+)")
                        If m.Success Then
                            Dim name As String = m.Groups(1).Value.Trim
                            Dim value As String = m.Groups(2).Value.Trim

                            With r
                                ' Keys match case-insensitively and unknown keys are ignored; a
                                ' repeated key overwrites the earlier value, except BEGINMSG and
                                ' FINISHMSG, which append in file order.
                                Select Case name.ToUpper
                                    Case "LP"
                                        ' MaxLP is set before LP so that LP's clamp to MaxLP
                                        ' leaves the boss at full health; a negative value becomes
                                        ' 0.
                                        .SetMaxLP(Integer.Parse(value))
                                        .LP = .MaxLP
                                    Case "OP"
                                        .SetOP(Integer.Parse(value))
                                    Case "DP"
                                        .SetDP(Integer.Parse(value))
                                    Case "MV"
                                        .SetMV(Integer.Parse(value))
                                    Case "MONEY"
                                        .SetMoney(Integer.Parse(value))
                                    Case "SKINLEFT"
                                        ' Only the top-left corner comes from the file; the width
                                        ' and height stay at 128.
                                        .skinBounds.X = Integer.Parse(value)
                                    Case "SKINTOP"
                                        .skinBounds.Y = Integer.Parse(value)
                                    Case "BGM"
                                        ._bgmName = value
                                    Case "BEGINMSG"
                                        .beginMsgList.Add(value)
                                    Case "FINISHMSG"
                                        .finishMsgList.Add(value)
                                End Select
                            End With
                        End If
                    End If
                End If
                line = rd.ReadLine
            Loop
        End Using
        ' ToArray with the Boss type yields a typed Boss() even though the method returns Object,
        ' so callers can cast the result directly.
        Return DirectCast(buf.ToArray(GetType(Boss)), Boss())
    End Function
End Class
