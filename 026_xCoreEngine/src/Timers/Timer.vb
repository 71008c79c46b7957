Namespace Timers
  ''' <summary>
  ''' Uses DateTime.Now ticks, 10,000,000 per second. Now is local time, so readings move when the
  ''' clock or the daylight-saving offset changes.
  ''' </summary>
  Public Class Timer
    Implements System.ICloneable, ITimer

#Region " Constructor "
    Public Sub New()
      MyBase.New()

      'reset the base values to "startup" values
      mlngFrequency = TimeSpan.FromSeconds(1).Ticks
      ' CaptureTime is overridable, so a derived timer already reads its own clock here.
      ' PreviousCapturedTime stays 0 until the next capture.
      Call Me.CaptureTime()

      mlngStartTime = mlngCapturedTime

    End Sub
#End Region

#Region " Base members "
    Protected Friend mlngLastCapturedTime As Long
    Protected Friend mlngCapturedTime As Long
    Protected Friend mlngFrequency As Long
    Protected Friend mlngStartTime As Long
#End Region

#Region " Public methods "

#Region " Time Info "
    Public Overridable Function GetTimeInfo(ByVal Info As TimeInformation) As Long Implements ITimer.GetTimeInfo
      'Return the current time
      'Return the previous captured time
      'Return the duration since the last capture
      'Get the current system ticks count, based on the Now() method
      'Get the time difference (in ticks) between the last captured time and the current (based on the Now() method)
      'Return the frequncy that is used (10,000,000 ticks per second)

      Select Case Info
        Case Info.CapturedTime : Return mlngCapturedTime
        Case Info.Duration : Return (Now.Ticks - mlngCapturedTime)
        Case Info.DurationSincePreviousCapture : Return (Now.Ticks - mlngLastCapturedTime)
        Case Info.Frequency : Return mlngFrequency
        Case Info.PreviousCapturedTime : Return mlngLastCapturedTime
        Case Info.SystemTime : Return Now.Ticks
        Case Info.StartTime : Return mlngStartTime
        Case Info.DurationSinceStart : Return (Now.Ticks - mlngStartTime)
      End Select
    End Function
#End Region

#Region " Capture "
    Public Overridable Function CaptureTime() As Long Implements ITimer.CaptureTime
      'Capture the current time
      mlngLastCapturedTime = mlngCapturedTime

      'Get all the ticks in the system
      mlngCapturedTime = Now.Ticks

      Return mlngCapturedTime
    End Function
#End Region

#Region " Clone "
    Public Overridable Function Clone() As Object Implements ICloneable.Clone
      ' The constructor captures the time, then the copied fields replace it, so the copy measures
      ' from the same points.
      Dim result As New Timer

      result.mlngCapturedTime = mlngCapturedTime
      result.mlngFrequency = mlngFrequency
      result.mlngLastCapturedTime = mlngLastCapturedTime
      result.mlngStartTime = mlngStartTime

      Return result
    End Function
#End Region

#End Region

  End Class
End Namespace
