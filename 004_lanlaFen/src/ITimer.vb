' Defines the ITimer contract of captured stamps and on-demand readings, and the TimeInformation
' selector passed to GetTimeInfo.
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
    ' Other names the callers use for the values above.
    TicksPerSecond = Frequency
    TimerFrequency = Frequency
    Speed = Frequency
    TicksPerCount = Frequency
    eGetSeconds = Frequency
    ElapsedTicks = Frequency
    CurrentTicks = Frequency
    NowTicks = SystemTime
    CurrentTime = SystemTime
    TotalSeconds = SystemTime
    SecondsPerCount = SystemTime
    eGetMilliseconds = SystemTime
    EngineTimeMilliseconds = SystemTime
    TotalTimeInTicks = DurationSinceStart
    TotalTicks = DurationSinceStart
    ElapsedTime = DurationSinceStart
    NanoSeconds = Duration
    eGetTicks = Duration
    TicksPerFrame = Duration
End Enum

''' <summary>
''' Positive results only please
''' </summary>
<CLSCompliant(True)> _
Public Interface ITimer
    Function GetTimeInfo(ByVal Info As TimeInformation) As Long
    Function CaptureTime() As Long
End Interface
