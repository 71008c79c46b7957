Imports System.ComponentModel

Namespace Timers
  ''' <summary>
  ''' Reads the Windows performance counter. All times and durations are in counter counts, and
  ''' Frequency gives counts per second.
  ''' </summary>
  Public Class HiResolutionTimer
    Inherits Timer

#Region " Constructor "
    Public Sub New()
      Call MyBase.New()

      'reset the base values to "startup" values
      Call Me.CaptureTime()

      ' The base constructor already captured through this overridden CaptureTime, and it was
      ' called again, so start and previous both begin at the latest reading.
      mlngStartTime = mlngCapturedTime
      mlngLastCapturedTime = mlngStartTime
      ' Clears the 10,000,000 ticks per second set by the base constructor, so
      ' QueryPerformanceFrequency must supply the value.
      mlngFrequency = 0

      ' Without a frequency no count converts to seconds, so construction fails.
      If (QueryPerformanceFrequency(mlngFrequency) = False) Then
        Throw New Win32Exception(0, "High speed timer not availible on this system!")
      End If

    End Sub
#End Region

#Region " External imports "
    Private Declare Auto Function QueryPerformanceCounter Lib "Kernel32.dll" (ByRef lpPerformanceCount As Long) As Boolean
    Private Declare Auto Function QueryPerformanceFrequency Lib "Kernel32.dll" (ByRef lpFrequency As Long) As Boolean
#End Region

#Region " Public Methods "

#Region " Time Info "
    Public Overrides Function GetTimeInfo(ByVal Info As xCoreEngine.Timers.TimeInformation) As Long
      'Return the current time
      'Return the previous captured time
      'Return the duration since the last capture
      'Get the current performance counter value
      'Get the difference between the last captured time and the current performance counter value
      'Return the frequency of the performance counter

      Select Case Info
        Case Info.CapturedTime : Return mlngCapturedTime
        ' A Duration of 1,500,000 with a Frequency of 3,000,000 is half a second.
        Case Info.Duration : Dim result As Long : QueryPerformanceCounter(result) : Return (result - mlngCapturedTime)
        Case Info.DurationSincePreviousCapture : Dim result As Long : QueryPerformanceCounter(result) : Return (result - mlngLastCapturedTime)
        Case Info.Frequency : Return mlngFrequency
        Case Info.PreviousCapturedTime : Return mlngLastCapturedTime
        Case Info.SystemTime : Dim result As Long : QueryPerformanceCounter(result) : Return result
        Case Info.StartTime : Return mlngStartTime
        Case Info.DurationSinceStart : Dim result As Long : QueryPerformanceCounter(result) : Return (result - mlngStartTime)
      End Select
    End Function
#End Region

#Region " Capture "
    Public Overrides Function CaptureTime() As Long
      'Capture the current time
      mlngLastCapturedTime = mlngCapturedTime

      Call QueryPerformanceCounter(mlngCapturedTime)

      Return mlngCapturedTime
    End Function
#End Region

#Region " Clone "
    Public Overrides Function Clone() As Object
      ' The new instance reads the counter itself. The copied fields then replace those readings.
      Dim result As New HiResolutionTimer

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
