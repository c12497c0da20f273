''' <summary>
''' Enumerates three sound effects; Break holds the default value zero.
''' </summary>
Public Enum SoundEffect
    Break
    Hit
    Shot
End Enum
