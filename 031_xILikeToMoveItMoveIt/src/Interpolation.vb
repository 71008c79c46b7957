''' <summary>
''' Selects stepping between key values (Frames) or linear interpolation between keys.
''' </summary>
Public Enum Interpolation
    Frames = 0
    Linear = 1
End Enum
