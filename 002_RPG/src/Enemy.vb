''' <summary>
''' Enemy class implements IFighter interface.
''' </summary>
Public Class Enemy
    Implements IFighter

    ''' <summary>
    ''' Fields are assigned directly, skipping the setters' clamping, so LP is copied even if it
    ''' exceeds MaxLP; Boss overrides this method to copy its own fields after this one runs.
    ''' </summary>
    Protected Overridable Sub CopyTo(ByVal dest As Enemy)
        With dest
            ._tag = Me._tag
            .kind = Me.kind
            ._maxLP = Me._maxLP
            ._lifePoint = Me._lifePoint
            ._op = Me._op
            ._dp = Me._dp
            ._mv = Me._mv
            ._money = Me._money
        End With
    End Sub

    ''' <summary>
    ''' Get enemy's unique name
    ''' </summary>
    Public ReadOnly Property Tag() As String
        Get
            Return Me._tag
        End Get
    End Property
    Private _tag As String = ""
    ''' <summary>
    ''' Get enemy kind
    ''' </summary>
    Private kind As Integer = 0
    ''' <summary>
    ''' Get enemy's texture bounds
    ''' </summary>
    Public Overridable Function GetSkinBounds() As Rectangle
        ' Kinds fill a grid four cells wide of 64x64 cells starting at (64, 256); for example,
        ' kind 5 is column 1, row 1, giving (128, 320, 64, 64).
        Return New Rectangle(64 + 64 * (kind Mod 4), 256 + 64 * (kind \ 4), 64, 64)
    End Function

    ''' <summary>
    ''' Get MaxLP
    ''' </summary>
    Public ReadOnly Property MaxLP() As Integer Implements IFighter.MaxLP
        Get
            Return Me._maxLP
        End Get
    End Property
    Protected Sub SetMaxLP(ByVal value As Integer)
        ' A negative maximum is stored as 0, and an LP already above the new maximum is not
        ' lowered here.
        Me._maxLP = Math.Max(0, value)
    End Sub
    ''' <summary>
    ''' Maximum Life Point
    ''' </summary>
    Private _maxLP As Integer = 0
    '''<summary> Maximum Technical Point</summary>
    Public ReadOnly Property MaxTP() As Integer Implements IFighter.MaxTP
        Get
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Get or set LP
    ''' </summary>
    Public Property LP() As Integer Implements IFighter.LP
        Get
            Return Me._lifePoint
        End Get
        Set(ByVal Value As Integer)
            ' The value is clamped into 0..MaxLP; with MaxLP 60, setting -5 stores 0 and setting
            ' 80 stores 60.
            Me._lifePoint = Math.Min(Math.Max(0, Value), MaxLP)
        End Set
    End Property
    ''' <summary>
    ''' Life Point
    ''' </summary>
    Private _lifePoint As Integer = 0
    ''' <summary>
    ''' Get or set TP
    ''' </summary>
    Public Property TP() As Integer Implements IFighter.TP
        Get
            ' TP always reads 0 and the setter discards its value, matching MaxTP of 0.
            Return 0
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property
    ''' <summary>
    ''' Get Offensive Power
    ''' </summary>
    Public ReadOnly Property OP() As Integer Implements IFighter.OP
        Get
            Return Me._op
        End Get
    End Property
    ''' <summary>
    ''' OP, DP, MV and Money are stored exactly as given, with no range check.
    ''' </summary>
    Protected Sub SetOP(ByVal value As Integer)
        Me._op = value
    End Sub
    ''' <summary> Offensive Power</summary>
    Private _op As Integer = 0
    ''' <summary>
    ''' Get Defensive Power
    ''' </summary>
    Public ReadOnly Property DP() As Integer Implements IFighter.DP
        Get
            Return Me._dp
        End Get
    End Property
    Protected Sub SetDP(ByVal value As Integer)
        Me._dp = value
    End Sub
    ''' <summary> Defensive Power</summary>
    Private _dp As Integer = 0
    ''' <summary>
    ''' Get Movement
    ''' </summary>
    Public ReadOnly Property MV() As Integer Implements IFighter.MV
        Get
            Return Me._mv
        End Get
    End Property
    Protected Sub SetMV(ByVal value As Integer)
        Me._mv = value
    End Sub
    ''' <summary> Movement</summary>
    Private _mv As Integer = 0
    ''' <summary>
    ''' Get Money
    ''' </summary>
    Public ReadOnly Property Money() As Integer
        Get
            Return Me._money
        End Get
    End Property
    Protected Sub SetMoney(ByVal value As Integer)
        Me._money = value
    End Sub
    ''' <summary> Money</summary>
    Private _money As Integer = 0

    ''' <summary>
    ''' This constructor sets only the tag, leaving kind and every stat at 0 for a subclass such as
    ''' Boss to fill in.
    ''' </summary>
    Protected Sub New(ByVal tagName As String)

        Me._tag = tagName

    End Sub
    ''' <summary>
    ''' Get Data of Enemy.
    ''' </summary>
    Public Sub New(ByVal kind As Integer)
        Me.kind = kind

        ' strength is the sum of how far each of the hero's four stats is above its base, so
        ' enemies grow with the hero; it is negative when the stats are below base.
        Dim strength As Integer = 0
        With Instances.Current.Hero
            strength += .PhysicalEnergy - Hero.PhysicalEnergyBase
            strength += .PsychicEnergy - Hero.PsychicEnergyBase
            strength += .Strength - Hero.StrengthBase
            strength += .Quickness - Hero.QuicknessBase
        End With

        ' For example, strength 20 gives MaxLP 70, OP 50 + 60\4 = 65, DP 45 and MV 35, because the
        ' multiplication happens before the integer division.
        Me._maxLP = 50 + strength
        Me._lifePoint = Me.MaxLP
        Me._op = 50 + strength * 3 \ 4
        Me._dp = 30 + strength * 3 \ 4
        Me._mv = 20 + strength * 3 \ 4
        ' The reward starts at 100 and adds the current GameInfo.Fight value.
        Me._money = 100 + Instances.Current.GameInfo.Fight

        ' Each kind scales some stats with truncating integer math; for example, kind 1 with OP 65
        ' gives 65*13\10 = 84, and kind 0 keeps the base stats.
        Select Case kind
            Case 0
            Case 1
                Me._op = Me._op * 13 \ 10
            Case 2
                Me._dp = Me._dp * 13 \ 10
            Case 3
                Me._mv = Me._mv * 13 \ 10
            Case 4
                Me._op = Me._op * 12 \ 10
                Me._dp = Me._dp * 12 \ 10
            Case 5
                Me._dp = Me._dp * 12 \ 10
                Me._mv = Me._mv * 12 \ 10
            Case 6
                Me._mv = Me._mv * 12 \ 10
                Me._op = Me._op * 12 \ 10
            Case 7
                Me._op = Me._op * 11 \ 10
                Me._dp = Me._dp * 11 \ 10
                Me._mv = Me._mv * 11 \ 10
            Case Else
                ' A kind outside 0 to 7 reaches this line only after the stats are already
                ' computed, and the throw means no instance is returned.
                Throw New ArgumentOutOfRangeException("Enemy kind must be within 0 to 7.")
        End Select
    End Sub

End Class
