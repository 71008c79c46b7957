' Implements ITimer from DateTime.Now ticks, where a Frequency of 10,000,000 per second makes one
' tick 100 nanoseconds. It keeps the current capture, the previous capture and the construction
' stamp. Each duration request in GetTimeInfo is measured against a fresh Now reading.
Option Explicit On
Option Strict On

''' <summary>
''' This timer has about 100 nanosecond resolution
''' </summary>
<CLSCompliant(True)> _
Public Class Timer
    Implements ITimer
    Implements ICloneable

    Protected Friend mlngLastCapturedTime As Long
    Protected Friend mlngCapturedTime As Long
    ''' <summary>
    ''' Fixed at DateTime ticks per second and never read from the clock.
    ''' </summary>
    Private mlngFrequency As Long = 10000000
    Private mlngStartTime As Long

    Public Sub New()
        ' This capture moves the initial 0 into the previous slot, so PreviousCapturedTime stays 0
        ' until a second capture.
        CaptureTime()
        mlngStartTime = mlngCapturedTime
    End Sub

    Public Function CaptureTime() As Long Implements ITimer.CaptureTime
        mlngLastCapturedTime = mlngCapturedTime
        mlngCapturedTime = Now.Ticks
        Return mlngCapturedTime
    End Function

    Public Function GetTimeInfo(ByVal Info As TimeInformation) As Long Implements ITimer.GetTimeInfo
        Select Case Info
            Case TimeInformation.CapturedTime
                Return mlngCapturedTime
            Case TimeInformation.Duration
                Return (Now.Ticks - mlngCapturedTime)
            Case TimeInformation.DurationSincePreviousCapture
                Return (Now.Ticks - mlngLastCapturedTime)
            Case TimeInformation.Frequency
                Return mlngFrequency
            Case TimeInformation.PreviousCapturedTime
                Return mlngLastCapturedTime
            Case TimeInformation.SystemTime
                Return Now.Ticks
            Case TimeInformation.StartTime
                Return mlngStartTime
            Case TimeInformation.DurationSinceStart
                Return (Now.Ticks - mlngStartTime)
        End Select

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The new instance takes its own stamp, which the copied fields then replace.
        Dim copy As New Timer()

        copy.mlngCapturedTime = mlngCapturedTime
        copy.mlngFrequency = mlngFrequency
        copy.mlngLastCapturedTime = mlngLastCapturedTime
        copy.mlngStartTime = mlngStartTime

        Return copy
    End Function
End Class
