''' <summary>
''' Lists four movement directions plus None, which holds the default value zero.
''' </summary>
Public Enum Direction
    None
    Right
    Left
    Down
    Up
End Enum
