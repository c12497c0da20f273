' Defines a defensive item with defense points and weight, read from an INI-style text file where
' each bracketed header starts a new entry and the key=value lines after it fill that entry. The
' shared LoadData reads the file line by line and offers each pair to the base Item's LoadData
' first; it sets DP or WEIGHT only when that call returns False. Clone builds a new instance with
' the same tag, then CopyTo runs the base copy before copying the two integers.
Imports System.Text.RegularExpressions

Public Class Guard
    Inherits Item

    ''' <summary>
    ''' The base copy runs first so inherited state is in place before this type's fields are
    ''' copied; dest must be a Guard, or the cast throws InvalidCastException.
    ''' </summary>
    Protected Overrides Sub CopyTo(ByVal dest As Item)
        MyBase.CopyTo(dest)
        With DirectCast(dest, Guard)
            ._defensePoint = Me._defensePoint
            ._weight = Me._weight
        End With
    End Sub

    Public Overrides Function Clone() As Item
        Dim ret As New Guard(Me.Tag)
        Me.CopyTo(ret)
        Return ret
    End Function

    Private _defensePoint As Integer = 0
    Public Property DP() As Integer
        Get
            Return _defensePoint
        End Get
        Set(ByVal Value As Integer)
            _defensePoint = Value
        End Set
    End Property

    Private _weight As Integer = 0
    Public Property Weight() As Integer
        Get
            Return _weight
        End Get
        Set(ByVal Value As Integer)
            _weight = Value
        End Set
    End Property

    Protected Sub New(ByVal tagName As String)
        MyBase.New(tagName)
    End Sub

    ''' <summary>
    ''' The file is opened read-only and other readers may share it. The function has no declared
    ''' type, so callers receive the Guard() array as Object.
    ''' </summary>
    Public Overloads Shared Function LoadData(ByVal filePath As String)
        Using fs As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Return LoadData(fs)
        End Using
    End Function
    Private Overloads Shared Function LoadData(ByVal theStream As System.IO.Stream)
        Dim dataList As New ArrayList
        Dim current As Guard = Nothing
        Using reader As New System.IO.StreamReader(theStream, Util.GetINIStreamEncoding)
            Dim line As String = reader.ReadLine
            While Not line Is Nothing
                line = line.Trim
                If line.StartsWith("#") = False Then
                    Dim m As Match
                    m = Regex.Match(line, "\[(\w+)\]")
                    If m.Success Then
                        current = New Guard(m.Groups(1).Value.Trim)
                        dataList.Add(current)
                    Else
                        ' The first group is greedy, so the split falls at the last equals sign:
                        ' "A=B=C" gives key "A=B" and value "C". Blank lines match neither pattern
                        ' and are ignored.
                        m = Regex.Match(line, "(.+)=(.+)")
                        If m.Success Then
                            Dim key As String = m.Groups(1).Value.Trim, value As String = m.Groups(2).Value.Trim
                            ' Each pair goes to the most recent header, so every key line must
                            ' come after one. A value that is not a number makes Integer.Parse
                            ' throw.
                            With current
                                If .LoadData(key, value) = False Then
                                    Select Case key.ToUpper()
                                        Case "DP"
                                            ._defensePoint = Integer.Parse(value)
                                        Case "WEIGHT"
                                            ._weight = Integer.Parse(value)
                                    End Select
                                End If
                            End With
                        End If
                    End If
                End If
                line = reader.ReadLine
            End While
            Return DirectCast(dataList.ToArray(GetType(Guard)), Guard())
        End Using
    End Function
End Class
