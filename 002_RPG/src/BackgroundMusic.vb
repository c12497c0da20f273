''' <summary>
''' Names the background music tracks; Town is the only value defined.
''' </summary>
Public Enum BackgroundMusic
    Town
End Enum
