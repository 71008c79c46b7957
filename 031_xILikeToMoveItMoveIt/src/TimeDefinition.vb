''' <summary>
''' Defines how the time values should be interpreted.
''' </summary>
Public Enum TimeDefinition
    Ticks = 1
    MilliSeconds = 2
    ''' <summary>
    ''' Short aliases share their long name's number, so Milli and MilliSeconds compare equal.
    ''' </summary>
    Milli = 2
    Seconds = 3
    Sec = 3
    Minutes = 4
    Min = 4
    Hours = 5
    Days = 6
    Custom = 7
End Enum
