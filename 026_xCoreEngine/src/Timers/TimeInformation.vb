' Selector telling GetTimeInfo which stored time, current reading, duration or frequency to
' return.
Namespace Timers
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
End Namespace
