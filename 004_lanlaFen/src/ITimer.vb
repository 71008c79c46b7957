Option Explicit On
Option Strict On

<CLSCompliant(True)> _
Public Enum TimeInformation
    CapturedTime
    PreviousCapturedTime
    SystemTime
    Duration
    DurationSincePreviousCapture
    DurationSinceStart
    Frequency
    StartTime
End Enum

''' <summary>
''' Positive results only please
''' </summary>
<CLSCompliant(True)> _
Public Interface ITimer
    ''' <summary>
    ''' Frequency gives ticks per second, so a duration divided by it gives seconds.
    ''' </summary>
    Function GetTimeInfo(ByVal Info As TimeInformation) As Long
    Function CaptureTime() As Long
End Interface
