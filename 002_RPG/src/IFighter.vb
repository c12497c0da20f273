''' <summary>
''' Defines integer stats in two groups: settable LP and TP, each with a read-only maximum, and
''' three further read-only values.
''' </summary>
Public Interface IFighter
    ReadOnly Property MaxLP() As Integer
    ReadOnly Property MaxTP() As Integer

    Property LP() As Integer
    Property TP() As Integer

    ReadOnly Property OP() As Integer
    ReadOnly Property DP() As Integer
    ReadOnly Property MV() As Integer

End Interface
