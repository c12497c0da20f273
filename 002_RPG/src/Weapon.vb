' Defines an attack item whose current offence is a base value raised by forging, lowered by
' breakage and capped by a maximum, plus two techniques that are cloned on copy. The shared
' LoadData parses an INI-style file into an array of weapons and writes fields directly, so the
' setter clamps are skipped while loading. The Forged and Broken setters clamp any later change.
' LoadTechMotions must run after the technique names are set, because it builds each motion file
' path from a name.
Imports System.Text.RegularExpressions

Public Class Weapon
    Inherits Item

    Protected Overrides Sub CopyTo(ByVal dest As Item)
        MyBase.CopyTo(dest)
        With DirectCast(dest, Weapon)
            ._baseOP = Me._baseOP
            ._maxOP = Me._maxOP
            ._forged = Me._forged
            ._broken = Me._broken
            ' The techniques receive the results of Clone instead of the source's references, so
            ' reassigning a copy's technique fields leaves the original's fields alone.
            ._tech1 = Me._tech1.Clone
            ._tech2 = Me._tech2.Clone
        End With
    End Sub

    Public Overrides Function Clone() As Item
        Dim ret As New Weapon(Me.Tag)
        Me.CopyTo(ret)
        Return ret
    End Function

    Private _baseOP As Integer = 0
    ''' <summary>
    ''' basic offence point.
    ''' </summary>
    Public Property BaseOP() As Integer
        Get
            Return _baseOP
        End Get
        Set(ByVal Value As Integer)
            _baseOP = Value
        End Set
    End Property

    Private _maxOP As Integer = 0
    Public Property MaxOP() As Integer
        Get
            Return _maxOP
        End Get
        Set(ByVal Value As Integer)
            _maxOP = Value
        End Set
    End Property

    Private _forged As Integer = 0
    Public Property Forged() As Integer
        Get
            Return _forged
        End Get
        Set(ByVal Value As Integer)
            ' Only an upper bound is applied, and it is worked out from the current BaseOP and
            ' MaxOP, so set those first. With BaseOP 10 and MaxOP 15, setting 8 stores 5, while
            ' negative values pass through unchanged.
            _forged = Math.Min(Value, Me.MaxOP - Me.BaseOP)
        End Set
    End Property

    Private _broken As Integer = 0
    Public Property Broken() As Integer
        Get
            Return _broken
        End Get
        Set(ByVal Value As Integer)
            ' Breakage is capped at the forged total. With BaseOP 10 and Forged 5, setting 20
            ' stores 15, and OP then drops to 0.
            _broken = Math.Min(Value, Me.BaseOP + Me.Forged)
        End Set
    End Property

    Public ReadOnly Property CanUseTech2() As Boolean
        Get
            ' True only when forging has reached the cap exactly, for example BaseOP 10 plus
            ' Forged 5 against MaxOP 15.
            If Me.BaseOP + Me.Forged = Me.MaxOP Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' current offence point.
    ''' </summary>
    Public ReadOnly Property OP() As Integer
        Get
            ' The clamp at zero matters because Broken values read by LoadData bypass the setter
            ' cap and can exceed the forged total.
            Return Math.Max(0, Me.BaseOP + Me.Forged - Me.Broken)
        End Get
    End Property

    Private _tech1 As New WeaponTech("", 100, 100)
    Public Property Tech1() As WeaponTech
        Get
            Return _tech1
        End Get
        Set(ByVal Value As WeaponTech)
            _tech1 = Value
        End Set
    End Property
    Private _tech2 As New WeaponTech("", 100, 100)
    Public Property Tech2() As WeaponTech
        Get
            Return _tech2
        End Get
        Set(ByVal Value As WeaponTech)
            _tech2 = Value
        End Set
    End Property

    Protected Sub New(ByVal tagName As String)
        MyBase.New(tagName)
    End Sub

    Public Sub LoadTechMotions()
        ' The paths are relative to the current directory: a technique named Slash reads
        ' TechMotions\Slash.ini. With the default empty name, the file name is just ".ini".
        Me._tech1.LoadMotions(System.IO.Path.Combine("TechMotions", Me._tech1.Name & ".ini"))
        Me._tech2.LoadMotions(System.IO.Path.Combine("TechMotions", Me._tech2.Name & ".ini"))
    End Sub

    Public Overloads Shared Function LoadData(ByVal filePath As String)
        Using fs As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Return LoadData(fs)
        End Using
    End Function
    Private Overloads Shared Function LoadData(ByVal theStream As System.IO.Stream)
        Dim dataList As New ArrayList
        Dim current As Weapon = Nothing
        Using reader As New System.IO.StreamReader(theStream, Util.GetINIStreamEncoding)
            Dim line As String = reader.ReadLine
            While Not line Is Nothing
                line = line.Trim
                ' Lines starting with "#" are comments. Blank lines match neither pattern below
                ' and fall through without effect.
                If line.StartsWith("#") = False Then
                    Dim m As Match
                    m = Regex.Match(line, "\[(\w+)\]")
                    If m.Success Then
                        current = New Weapon(m.Groups(1).Value.Trim)
                        dataList.Add(current)
                    Else
                        m = Regex.Match(line, "(.+)=(.+)")
                        If m.Success Then
                            ' The greedy key group splits at the last equals sign, so "A=B=C"
                            ' gives key "A=B". Pairs apply to the latest header, so each key line
                            ' must follow one.
                            Dim key As String = m.Groups(1).Value.Trim, value As String = m.Groups(2).Value.Trim
                            With current
                                ' The base Item gets the first chance at every key. Only keys for
                                ' which it returns False are matched here, without regard to case
                                ' because of ToUpper. Unknown keys are ignored.
                                If .LoadData(key, value) = False Then
                                    Select Case key.ToUpper()
                                        Case "BASEOP"
                                            ._baseOP = Integer.Parse(value)
                                        Case "MAXOP"
                                            ._maxOP = Integer.Parse(value)
                                        Case "FORGED"
                                            ._forged = Integer.Parse(value)
                                        Case "BROKEN"
                                            ._broken = Integer.Parse(value)
                                        Case "TECH1_NAME"
                                            ._tech1.Name = value
                                        Case "TECH1_MULOP"
                                            ._tech1.MulOP = Integer.Parse(value)
                                        Case "TECH1_MULDP"
                                            ._tech1.MulDP = Integer.Parse(value)
                                        Case "TECH2_NAME"
                                            ._tech2.Name = value
                                        Case "TECH2_MULOP"
                                            ._tech2.MulOP = Integer.Parse(value)
                                        Case "TECH2_MULDP"
                                            ._tech2.MulDP = Integer.Parse(value)
                                    End Select
                                End If
                            End With
                        End If
                    End If
                End If
                line = reader.ReadLine
            End While
            ' ToArray with the element type gives a typed Weapon() array in file order. A tag that
            ' appears more than once yields separate entries.
            Return DirectCast(dataList.ToArray(GetType(Weapon)), Weapon())
        End Using
    End Function

End Class
