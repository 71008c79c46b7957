' Contract for a time source: query a TimeInformation value or capture the current time.
Namespace Timers
  Public Interface ITimer
    Function GetTimeInfo(ByVal Info As TimeInformation) As Long
    Function CaptureTime() As Long
  End Interface
End Namespace
