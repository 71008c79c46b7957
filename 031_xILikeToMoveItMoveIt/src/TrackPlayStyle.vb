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
    ''' <summary>
    ''' The direction bits; a new track carries both. GetTrackValue reads Once, Looping, Linear and
    ''' KeyLock, and a track with neither Linear nor KeyLock gives its current key's value.
    ''' </summary>
    Forward = 16
    Reverse = 32
    ''' <summary>
    ''' Loops, holding each key's value until the next key (frames).
    ''' </summary>
    [Loop] = Looping Or KeyLock
    ''' <summary>
    ''' Loops, interpolating linearly between keys.
    ''' </summary>
    CycleLerp = Looping Or Linear
    ''' <summary>
    ''' Loops linearly over keys that run forward and back again.
    ''' </summary>
    LoopWithReverse = Looping Or Linear Or Forward Or Reverse
End Enum
