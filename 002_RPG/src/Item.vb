' Defines the item types, read from INI-style files with one section per item, along with a typed
' item list and the weapon-technique structure. Each subclass's shared LoadData parses a file: a
' [tag] line starts a new object, and each key=value line after it is offered first to the base
' Item.LoadData for the common keys, then to the subclass's own keys. Cloning creates a new object
' with the same tag and lets the CopyTo chain copy the base fields before each subclass copies its
' own. WeaponTech keeps technique multipliers plus raw motion lines loaded from a separate file.
Imports System.Collections
Imports System.Text.RegularExpressions

Public MustInherit Class Item
    ''' <summary>
    ''' Each subclass returns a new object of its own type so that CopyTo can cast the destination.
    ''' </summary>
    Public MustOverride Function Clone() As Item

    ''' <summary>
    ''' Subclass overrides call this first and then cast dest to their own type, so dest must be the
    ''' same subclass or DirectCast throws. The tag is copied even though dest already received it
    ''' from its constructor.
    ''' </summary>
    Protected Overridable Sub CopyTo(ByVal dest As Item)
        With dest
            ._tag = Tag
            ._name = Name
            ._comment = Comment
            ._price = _price
        End With
    End Sub

    ''' <summary>
    ''' Set only by the constructor or CopyTo, so it stays fixed after loading; Instances uses it as
    ''' the item table key.
    ''' </summary>
    Private _tag As String = ""
    Public ReadOnly Property Tag() As String
        Get
            Return _tag
        End Get
    End Property

    Private _name As String = ""
    Public Property Name() As String
        Get
            Return Me._name
        End Get
        Set(ByVal Value As String)
            Me._name = Value
        End Set
    End Property

    Private _comment As String = ""
    Public Property Comment() As String
        Get
            Return Me._comment
        End Get
        Set(ByVal Value As String)
            Me._comment = Value
        End Set
    End Property

    Private _price As Integer = 0
    Public Property Price() As Integer
        Get
            Return Me._price
        End Get
        Set(ByVal Value As Integer)
            Me._price = Value
        End Set
    End Property

    ''' <summary>
    ''' Being private, this constructor cannot be reached by subclasses, so each one must pass a
    ''' tag.
    ''' </summary>
    Private Sub New()

    End Sub

    Protected Sub New(ByVal tagName As String)
        Me._tag = tagName
    End Sub

    '戻り値が True: パラメータ名が有効(読み込み成功)
    Protected Function LoadData(ByVal paramName As String, ByVal paramValue As String) As Boolean
        Select Case paramName.ToUpper()
            Case "NAME" : Me._name = paramValue
            Case "COMMENT" : Me._comment = paramValue
            Case "PRICE" : Me._price = Integer.Parse(paramValue)
            Case Else : Return False
        End Select
        Return True
    End Function
End Class

''' <summary>
''' A CollectionBase wrapper that casts on read, so the indexer always returns an Item.
''' </summary>
Public Class ItemList
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As Item
        Get
            Return CType(Me.InnerList.Item(index), Item)
        End Get
        Set(ByVal Value As Item)
            Me.InnerList.Item(index) = Value
        End Set
    End Property

    Public Sub Add(ByVal value As Item)
        Me.InnerList.Add(value)
    End Sub

    ''' <summary>
    ''' Accepts an array such as the one returned by LoadData. The typed loop variable casts each
    ''' element, so any element that is not an Item throws InvalidCastException.
    ''' </summary>
    Public Sub Add(ByVal value As Array)
        For Each theItem As Item In value
            Me.InnerList.Add(theItem)
        Next theItem
    End Sub
End Class

Public Class LPHealer
    Inherits Item

    Protected Overrides Sub CopyTo(ByVal dest As Item)
        MyBase.CopyTo(dest)
        With DirectCast(dest, LPHealer)
            ._recovery = Me.Recovery
        End With
    End Sub

    Public Overrides Function Clone() As Item
        Dim newObj As New LPHealer(Me.Tag)
        Me.CopyTo(newObj)
        Return newObj
    End Function

    Private _recovery As Integer = 0
    Public Property Recovery() As Integer
        Get
            Return Me._recovery
        End Get
        Set(ByVal Value As Integer)
            Me._recovery = Value
        End Set
    End Property

    Public Sub New(ByVal tagName As String)
        MyBase.new(tagName)
    End Sub

    ''' <summary>
    ''' Returns an Object that is really an LPHealer array, so callers must cast it. The file is
    ''' opened read-only and allows other readers.
    ''' </summary>
    Public Overloads Shared Function LoadData(ByVal filePath As String) As Object
        Using theStream As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Return LoadData(theStream)
        End Using
    End Function

    ''' <summary>
    ''' Lines are trimmed, and lines starting with # are skipped. The header pattern is not anchored
    ''' and \w+ takes only word characters, so the tag comes from the first bracketed word on the
    ''' line. Lines matching neither pattern, such as blank lines, are ignored.
    ''' </summary>
    Private Overloads Shared Function LoadData(ByVal theStream As System.IO.Stream) As Object
        Dim allItem As New ArrayList()
        Dim currentLPHealer As LPHealer = Nothing
        Using reader As New System.IO.StreamReader(theStream, Util.GetINIStreamEncoding())
            Dim currentLine As String = reader.ReadLine()
            Do While currentLine IsNot Nothing
                currentLine = currentLine.Trim()

                If Not currentLine.StartsWith("#") Then
                    ' A key line must follow a header; otherwise currentLPHealer is Nothing and
                    ' the LoadData call throws.
                    With Regex.Match(currentLine, "\[(\w+)\]")
                        If .Success Then
                            currentLPHealer = New LPHealer(.Groups(1).Value.Trim())
                            allItem.Add(currentLPHealer)
                        Else
                            ' The greedy first group splits at the last '=', so "NAME=a=b" gives
                            ' key "NAME=a" and value "b".
                            With Regex.Match(currentLine, "(.+)=(.+)")
                                If .Success Then
                                    Dim paramName As String = .Groups(1).Value.Trim()
                                    Dim value As String = .Groups(2).Value.Trim()
                                    With currentLPHealer
                                        If Not .LoadData(paramName, value) Then
                                            ' Keys unknown to both the base class and this class
                                            ' are silently ignored.
                                            Select Case paramName.ToUpper()
                                                Case "RECOVERY" : ._recovery = Integer.Parse(value)
                                            End Select
                                        End If
                                    End With
                                End If
                            End With
                        End If
                    End With
                End If

                currentLine = reader.ReadLine()
            Loop
        End Using
        ' A typed array that callers can CType to LPHealer().
        Return allItem.ToArray(GetType(LPHealer))
    End Function
End Class

''' <summary>
''' Parsed exactly like LPHealer, but with the two keys DAMAGE and ACCIDENTALITY, both of which must
''' be integers.
''' </summary>
Public Class Bomb
    Inherits Item

    ''' <summary>
    ''' Copies both of Bomb's own fields after the base fields, so a clone matches the template
    ''' field for field.
    ''' </summary>
    Protected Overrides Sub CopyTo(ByVal dest As Item)
        MyBase.CopyTo(dest)
        With DirectCast(dest, Bomb)
            ._damage = Me.Damage
            ._accidentality = Me.Accidentality
        End With
    End Sub

    Public Overrides Function Clone() As Item
        Dim newObj As New Bomb(Me.Tag)
        Me.CopyTo(newObj)
        Return newObj
    End Function

    Private _damage As Integer = 0
    Public Property Damage() As Integer
        Get
            Return Me._damage
        End Get
        Set(ByVal Value As Integer)
            Me._damage = Value
        End Set
    End Property

    Private _accidentality As Integer = 0
    Public Property Accidentality() As Integer
        Get
            Return Me._accidentality
        End Get
        Set(ByVal Value As Integer)
            Me._accidentality = Value
        End Set
    End Property

    Public Sub New(ByVal tagName As String)
        MyBase.new(tagName)
    End Sub

    Public Overloads Shared Function LoadData(ByVal filePath As String) As Object
        Using theStream As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Return LoadData(theStream)
        End Using
    End Function

    Private Overloads Shared Function LoadData(ByVal theStream As System.IO.Stream) As Object
        Dim allItem As New ArrayList()
        Dim currentBomb As Bomb = Nothing
        Using reader As New System.IO.StreamReader(theStream, Util.GetINIStreamEncoding())
            Dim currentLine As String = reader.ReadLine()
            Do While currentLine IsNot Nothing
                currentLine = currentLine.Trim()

                If Not currentLine.StartsWith("#") Then
                    With Regex.Match(currentLine, "\[(\w+)\]")
                        If .Success Then
                            currentBomb = New Bomb(.Groups(1).Value.Trim())
                            allItem.Add(currentBomb)
                        Else
                            With Regex.Match(currentLine, "(.+)=(.+)")
                                If .Success Then
                                    Dim paramName As String = .Groups(1).Value.Trim()
                                    Dim value As String = .Groups(2).Value.Trim()
                                    ' As with the other loaders, a key line before any [tag]
                                    ' header leaves this Nothing and throws.
                                    With currentBomb
                                        If Not .LoadData(paramName, value) Then
                                            Select Case paramName.ToUpper()
                                                Case "DAMAGE" : ._damage = Integer.Parse(value)
                                                Case "ACCIDENTALITY" : ._accidentality = Integer.Parse(value)
                                            End Select
                                        End If
                                    End With
                                End If
                            End With
                        End If
                    End With
                End If

                currentLine = reader.ReadLine()
            Loop
        End Using
        Return allItem.ToArray(GetType(Bomb))
    End Function
End Class

''' <summary>
''' Same file format as LPHealer, with a single POSITIONING key.
''' </summary>
Public Class Mapper
    Inherits Item

    Protected Overrides Sub CopyTo(ByVal dest As Item)
        MyBase.CopyTo(dest)
        With DirectCast(dest, Mapper)
            ._isPositioningHero = Me.IsPositioningHero
        End With
    End Sub

    Public Overrides Function Clone() As Item
        Dim newObj As New Mapper(Me.Tag)
        Me.CopyTo(newObj)
        Return newObj
    End Function

    Private _isPositioningHero As Boolean
    Public Property IsPositioningHero() As Boolean
        Get
            Return Me._isPositioningHero
        End Get

        Set(ByVal Value As Boolean)
            Me._isPositioningHero = Value
        End Set
    End Property

    Public Sub New(ByVal tagName As String)
        MyBase.new(tagName)
    End Sub

    Public Overloads Shared Function LoadData(ByVal filePath As String) As Object
        Using theStream As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Return LoadData(theStream)
        End Using
    End Function

    Private Overloads Shared Function LoadData(ByVal theStream As System.IO.Stream) As Object
        Dim allItem As New ArrayList()
        Dim currentMapper As Mapper = Nothing
        Using reader As New System.IO.StreamReader(theStream, Util.GetINIStreamEncoding())
            Dim currentLine As String = reader.ReadLine()
            Do While currentLine IsNot Nothing
                currentLine = currentLine.Trim()

                If Not currentLine.StartsWith("#") Then
                    With Regex.Match(currentLine, "\[(\w+)\]")
                        If .Success Then
                            currentMapper = New Mapper(.Groups(1).Value.Trim())
                            allItem.Add(currentMapper)
                        Else
                            With Regex.Match(currentLine, "(.+)=(.+)")
                                If .Success Then
                                    Dim paramName As String = .Groups(1).Value.Trim()
                                    Dim value As String = .Groups(2).Value.Trim()
                                    With currentMapper
                                        If Not .LoadData(paramName, value) Then
                                            Select Case paramName.ToUpper()
                                                ' Boolean.Parse accepts True or False in any letter
                                                ' case; any other text throws FormatException and
                                                ' ends the load. This goes through the property
                                                ' setter, while the other loaders write the fields
                                                ' directly.
                                                Case "POSITIONING" : .IsPositioningHero = Boolean.Parse(value)
                                            End Select
                                        End If
                                    End With
                                End If
                            End With
                        End If
                    End With
                End If

                currentLine = reader.ReadLine()
            Loop
        End Using
        Return allItem.ToArray(GetType(Mapper))
    End Function
End Class

''' <summary>
''' Because this is a structure, assignment copies the name and multipliers, but the motions array
''' is shared between copies until Clone is used.
''' </summary>
Public Structure WeaponTech
    ''' <summary>
    ''' Gives the copy its own motions array. If LoadMotions has never run, motions is Nothing and
    ''' this throws.
    ''' </summary>
    Public Function Clone() As WeaponTech
        Dim newWeaponTech As WeaponTech
        With newWeaponTech
            ._name = Me._name
            ._mulOP = Me._mulOP
            ._mulDP = Me._mulDP
            .motions = CType(Me.motions.Clone, String())
        End With
        Return newWeaponTech
    End Function

    ''' <summary>
    ''' Leaves motions as Nothing until LoadMotions is called.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal mulOP As Integer, ByVal mulDP As Integer)
        Me._name = name
        Me._mulOP = mulOP
        Me._mulDP = mulDP
    End Sub

    Private _name As String
    Public Property Name() As String
        Get
            Return Me._name
        End Get
        Set(ByVal Value As String)
            Me._name = Value
        End Set
    End Property

    Private _mulOP As Integer
    Public Property MulOP() As Integer
        Get
            Return Me._mulOP
        End Get
        Set(ByVal Value As Integer)
            Me._mulOP = Value
        End Set
    End Property

    Private _mulDP As Integer
    Public Property MulDP() As Integer
        Get
            Return Me._mulDP
        End Get
        Set(ByVal Value As Integer)
            Me._mulDP = Value
        End Set
    End Property

    Private motions() As String
    Public Function GetMotions() As String()
        ' Returns a copy so that callers cannot change the stored lines; like Clone, this throws
        ' if no motions have been loaded.
        Return CType(Me.motions.Clone(), String())
    End Function

    ''' <summary>
    ''' Because this is a structure, calling it on a copy (for example a For Each variable) fills
    ''' only that copy.
    ''' </summary>
    Public Sub LoadMotions(ByVal filePath As String)
        Using theStream As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            LoadMotions(theStream)
        End Using
    End Sub

    ''' <summary>
    ''' Keeps every raw line, untrimmed, including blank and # lines, unlike the item loaders.
    ''' Disposing the reader also closes the stream.
    ''' </summary>
    Public Sub LoadMotions(ByVal theStream As System.IO.Stream)
        Dim tempList As New ArrayList()
        Using reader As New System.IO.StreamReader(theStream, Util.GetINIStreamEncoding())
            Dim currentLine As String = reader.ReadLine()
            Do While currentLine IsNot Nothing
                tempList.Add(currentLine)
                currentLine = reader.ReadLine()
            Loop
            Me.motions = tempList.ToArray(GetType(String))
        End Using
    End Sub
End Structure
