''' <summary>
''' Defines how frames values are interpolated.
''' </summary>
Public Enum TrackPlayStyle
    ''' <summary>
    ''' The values are powers of two, so styles can be combined bitwise.
    ''' </summary>
    Once = 1
    Looping = 2
    Linear = 4
    KeyLock = 8
End Enum
