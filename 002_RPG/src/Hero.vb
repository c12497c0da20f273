' Models the player's hero: stats, life and tech points capped by those stats, an equipped weapon
' and guard, and a tool list, with the IFighter values OP, DP and MV derived from them. LoadData
' builds a hero from key=value lines and resolves equipment and tools by tag through
' Instances.Current.GetItem. SaveData writes the same keys back, so the two methods must stay in
' step. The first nonzero stats loaded are also recorded in shared Base properties, which every
' instance sees. GetSkinBounds picks the 32-pixel sprite cell for the current direction and frame.
Imports System
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Drawing


Public Class Hero
    Inherits Actor
    Implements IFighter

#Region "Property"
    ''' <summary>
    ''' Shared by all Hero instances. LoadData sets each Base value only while it is still 0, so the
    ''' first file that gives a nonzero stat fixes it, and later loads leave it unchanged.
    ''' </summary>
    Private Shared _physicalEnergyBase As Integer = 0
    Public Shared ReadOnly Property PhysicalEnergyBase() As Integer
        Get
            Return _physicalEnergyBase
        End Get
    End Property

    Private Shared _psychicEnergyBase As Integer = 0
    Public Shared ReadOnly Property PsychicEnergyBase() As Integer
        Get
            Return _psychicEnergyBase
        End Get
    End Property

    Private Shared _strengthBase As Integer = 0
    Public Shared ReadOnly Property StrengthBase() As Integer
        Get
            Return _strengthBase
        End Get
    End Property

    Private Shared _quicknessBase As Integer = 0
    Public Shared ReadOnly Property QuicknessBase() As Integer
        Get
            Return _quicknessBase
        End Get
    End Property

    Private _name As String = ""
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Private _physicalEnergy As Integer = 0
    Public Property PhysicalEnergy() As Integer
        Get
            Return _physicalEnergy
        End Get
        Set(ByVal Value As Integer)
            ' The setters clamp stats to zero or above. LoadData writes the fields directly, so a
            ' negative value read from a file is kept.
            _physicalEnergy = Math.Max(0, Value)
        End Set
    End Property
    Public ReadOnly Property MaxLP() As Integer _
        Implements IFighter.MaxLP
        Get
            ' Each point of physical energy gives ten life points, e.g. PhysicalEnergy 12 gives
            ' MaxLP 120.
            Return PhysicalEnergy * 10
        End Get
    End Property

    Private _psychicEnergy As Integer = 0
    Public Property PsychicEnergy() As Integer
        Get
            Return _psychicEnergy
        End Get
        Set(ByVal Value As Integer)
            _psychicEnergy = Math.Max(0, Value)
        End Set
    End Property
    Public ReadOnly Property MaxTP() As Integer _
        Implements IFighter.MaxTP
        Get
            Return PsychicEnergy * 10
        End Get
    End Property

    Private _strength As Integer = 0
    Public Property Strength() As Integer
        Get
            Return _strength
        End Get
        Set(ByVal Value As Integer)
            _strength = Math.Max(0, Value)
        End Set
    End Property

    Private _quickness As Integer = 0
    Public Property Quickness() As Integer
        Get
            Return _quickness
        End Get
        Set(ByVal Value As Integer)
            _quickness = Math.Max(0, Value)
        End Set
    End Property

    Private _lifePoint As Integer = 0
    Public Property LP() As Integer _
        Implements IFighter.LP
        Get
            Return _lifePoint
        End Get
        Set(ByVal Value As Integer)
            ' The value is clamped into 0..MaxLP, e.g. with MaxLP 120, setting 150 stores 120 and
            ' setting -5 stores 0. Lowering PhysicalEnergy later does not re-clamp an LP already
            ' stored.
            _lifePoint = Math.Min(Math.Max(0, Value), Me.MaxLP)
        End Set
    End Property

    Private _techPoint As Integer = 0
    Public Property TP() As Integer _
        Implements IFighter.TP
        Get
            Return _techPoint
        End Get
        Set(ByVal Value As Integer)
            ' Same clamp as LP, but against MaxTP.
            _techPoint = Math.Min(Math.Max(0, Value), Me.MaxTP)
        End Set
    End Property

    Private _weapon As Weapon = Nothing
    Public Property Weapon() As Weapon
        Get
            Return _weapon
        End Get
        Set(ByVal Value As Weapon)
            _weapon = Value
        End Set
    End Property

    Private _guard As Guard = Nothing
    Public Property Guard() As Guard
        Get
            Return _guard
        End Get
        Set(ByVal Value As Guard)
            _guard = Value
        End Set
    End Property

    'IFighter
    '攻擊力，能把對方幹掉多少血
    Public ReadOnly Property OP() As Integer _
        Implements IFighter.OP
        Get
            If Me.Weapon IsNot Nothing Then
                Return Me.Strength + Me.Weapon.OP
            Else
                Return Me.Strength
            End If
        End Get
    End Property

    '防禦力
    Public ReadOnly Property DP() As Integer _
        Implements IFighter.DP
        Get
            If Me.Guard IsNot Nothing Then
                ' Quickness counts at half with integer division, e.g. Quickness 7 adds 3, so a
                ' guard with DP 4 gives DP 7.
                Return Me.Guard.DP + Me.Quickness \ 2
            Else
                Return Me.Quickness \ 2
            End If
        End Get
    End Property

    '移動力
    Public ReadOnly Property MV() As Integer _
        Implements IFighter.MV
        Get
            If Me.Guard IsNot Nothing Then
                ' The guard's weight slows the hero but never below 1, e.g. Quickness 5 with
                ' Weight 8 gives 1. With no guard, MV is Quickness itself and can be 0.
                Return Math.Max(1, Me.Quickness - Me.Guard.Weight)
            Else
                Return Me.Quickness
            End If
        End Get
    End Property

    ''' <summary>
    ''' Read-only reference to one list per hero; callers change its contents but cannot replace it.
    ''' </summary>
    Private _tools As New ItemList()
    Public ReadOnly Property Tools() As ItemList
        Get
            Return _tools
        End Get
    End Property
#End Region
    Public Overrides Function GetSkinBounds() As Rectangle
        ' Each cell is 32 by 32 pixels. Rows 8 to 11 hold the down, up, right and left poses, and
        ' any other direction stays on row 0.
        Dim skinRect As Rectangle = New Rectangle(0, 0, 32, 32)
        Select Case Me.Direction
            Case Direction.Down : skinRect.Y = 8 * 32
            Case Direction.Up : skinRect.Y = 9 * 32
            Case Direction.Right : skinRect.Y = 10 * 32
            Case Direction.Left : skinRect.Y = 11 * 32
        End Select
        '一個方向有四種圖片
        '第一張圖：上下左右不動
        '第二張圖：右腳往前，左腳在後
        '第三張圖：和第一張重複
        '第四張圖：當第二張鏡射處理（Skin[Right]就可以直接轉換成第四張了）
        If Me.Frames \ 2 = 0 Then
            skinRect.X = 0 * 32
        Else
            skinRect.X = 1 * 32
        End If
        ' Integer division sends frames 0 and 1 to column 0 and frames 2 and 3 to column 1; e.g.
        ' facing Left at frame 3 returns the cell at X 32, Y 352.
        Return skinRect
    End Function

#Region "Create"
    ''' <summary>
    ''' Protected, so outside code gets a Hero through LoadData, which passes the tag "Hero" to the
    ''' Actor constructor.
    ''' </summary>
    Protected Sub New(ByVal tagName As String)
        MyBase.New(tagName)
    End Sub
#End Region

#Region "Serialization"
    Public Shared Function LoadData(ByVal filePath As String)
        Dim theStream As FileStream = New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
        Try
            Return LoadData(theStream)
        Finally
            theStream.Close()
        End Try
    End Function
    Private Shared Function LoadData(ByVal theStream As Stream)
        Dim data As New Hero("Hero")
        Dim theReader As StreamReader = New StreamReader(theStream, Util.GetINIStreamEncoding())
        Try
            Dim theLine As String = theReader.ReadLine()
            While theLine IsNot Nothing

                theLine = theLine.Trim()
                If theLine.StartsWith("#") = True Then
                    '是註解就不處理
                Else
                    ' Parsing matches GameInfo.LoadData: trimmed lines, '#' lines skipped, a
                    ' greedy split at the last '=', keys compared case-insensitively, unknown keys
                    ' ignored, and a repeated scalar key keeps its last value.
                    Dim theMatch As Match = Regex.Match(theLine, "(.+)=(.+)")
                    If theMatch.Success = True Then
                        Dim theKey As String = theMatch.Groups(1).Value.Trim()
                        Dim theValue As String = theMatch.Groups(2).Value.Trim()
                        With data
                            Select Case theKey.ToUpper()
                                Case "NAME" : ._name = theValue
                                Case "PHYSICALENERGY" : ._physicalEnergy = Integer.Parse(theValue)
                                    ' The base is taken from the raw parsed value, with no clamp
                                    ' applied.
                                    If _physicalEnergyBase = 0 Then _physicalEnergyBase = ._physicalEnergy
                                Case "PSYCHICENERGY" : ._psychicEnergy = Integer.Parse(theValue)
                                    If _psychicEnergyBase = 0 Then _psychicEnergyBase = ._psychicEnergy
                                Case "STRENGTH" : ._strength = Integer.Parse(theValue)
                                    If _strengthBase = 0 Then _strengthBase = ._strength
                                Case "QUICKNESS" : ._quickness = Integer.Parse(theValue)
                                    If _quicknessBase = 0 Then _quicknessBase = ._quickness
                                Case "LP" : ._lifePoint = Integer.Parse(theValue)
                                Case "TP" : ._techPoint = Integer.Parse(theValue)
                                ' Weapon and Guard store the result of Clone cast with DirectCast,
                                ' which throws if the tag names an item of another type. Tools
                                ' entries are added exactly as GetItem returns them.
                                Case "WEAPON" : ._weapon = DirectCast(Instances.Current.GetItem(theValue).Clone(), Weapon)
                                ' These lines dereference _weapon, so a Forged or Broken line read
                                ' while no weapon is set throws NullReferenceException.
                                Case "FORGED" : ._weapon.Forged = Integer.Parse(theValue)
                                Case "BROKEN" : ._weapon.Broken = Integer.Parse(theValue)
                                Case "GUARD" : ._guard = DirectCast(Instances.Current.GetItem(theValue).Clone(), Guard)
                                ' Each Tools line adds one entry, so a repeated tag gives repeated
                                ' items.
                                Case "TOOLS" : ._tools.Add(Instances.Current.GetItem(theValue))
                            End Select
                        End With
                    End If
                End If
                theLine = theReader.ReadLine()
            End While
            Return data
        Finally
            theReader.Close()
        End Try
    End Function

    Public Sub SaveData(ByVal filePath As String)
        Dim theStream As FileStream = New FileStream(filePath, FileMode.Create, FileAccess.Write, FileShare.None)
        Try
            SaveData(theStream)
        Finally
            theStream.Close()
        End Try
    End Sub
    Private Sub SaveData(ByVal theStream As Stream)
        '把目前的資料寫到theStream中
        Dim theWriter As StreamWriter = New StreamWriter(theStream, Util.GetINIStreamEncoding())
        Try
            theWriter.WriteLine(String.Format("Name={0}", _name))
            ' Stats and points are written from the fields without clamping, matching how LoadData
            ' reads them back.
            theWriter.WriteLine(String.Format("PhysicalEnergy={0}", _physicalEnergy))
            theWriter.WriteLine(String.Format("PsychicEnergy={0}", _psychicEnergy))
            theWriter.WriteLine(String.Format("Strength={0}", _strength))
            theWriter.WriteLine(String.Format("Quickness={0}", _quickness))
            theWriter.WriteLine(String.Format("LP={0}", _lifePoint))
            theWriter.WriteLine(String.Format("TP={0}", _techPoint))
            ' Weapon is written before Forged and Broken so that LoadData has the weapon
            ' before setting them. A missing weapon or guard writes no line, and LoadData
            ' leaves it Nothing.
            If _weapon IsNot Nothing Then
                theWriter.WriteLine(String.Format("Weapon={0}", _weapon.Tag))
                theWriter.WriteLine(String.Format("Forged={0}", _weapon.Forged))
                theWriter.WriteLine(String.Format("Broken={0}", _weapon.Broken))
            End If
            If _guard IsNot Nothing Then theWriter.WriteLine(String.Format("Guard={0}", _guard.Tag))
            ' Equipment and tools are saved by Tag alone, and loading rebuilds them through
            ' GetItem. Forged and Broken are the only per-item values written.
            Dim theItem As Item
            For Each theItem In _tools
                theWriter.WriteLine(String.Format("Tools={0}", theItem.Tag))
            Next
        Finally
            theWriter.Close()
        End Try
    End Sub
#End Region

End Class
