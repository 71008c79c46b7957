' Supplies ITimer readings from Stopwatch timestamps, which run at Stopwatch.Frequency ticks per
' second. Each CaptureTime shifts the current stamp into the previous slot before reading a new
' one. GetTimeInfo can then report either stamp, or the distance from either stamp to a fresh
' reading. It can also measure from the stamp taken at construction. All results are raw ticks, so
' divide by the Frequency value to get seconds.
Option Explicit On
Option Strict On

Imports System.ComponentModel

Public Class HiResolutionTimer
    Implements ITimer
    Implements ICloneable

    Protected Friend mlngLastCapturedTime As Long
    Protected Friend mlngCapturedTime As Long
    Private mlngFrequency As Long
    Private mlngStartTime As Long

    ''' <summary>
    ''' The ByRef Long is filled with the current count of System.Diagnostics.Stopwatch, the
    ''' high resolution counter of the runtime.
    ''' </summary>
    Private Overloads Shared Function QueryPerformanceCounter(ByRef lpPerformanceCount As Long) As Boolean
        lpPerformanceCount = Stopwatch.GetTimestamp()
        Return True
    End Function

    ''' <summary>
    ''' Fails only when Stopwatch reports a non-positive frequency, and the constructor then throws.
    ''' </summary>
    Private Overloads Shared Function QueryPerformanceFrequency(ByRef lpFrequency As Long) As Boolean
        lpFrequency = Stopwatch.Frequency
        Return lpFrequency > 0
    End Function

    Public Sub New()
        CaptureTime()
        ' The first capture becomes both the start and the previous capture, so DurationSinceStart
        ' and DurationSincePreviousCapture begin equal.
        mlngStartTime = mlngCapturedTime

        mlngLastCapturedTime = mlngStartTime
        mlngFrequency = 0

        If Not QueryPerformanceFrequency(mlngFrequency) Then
            'timer doesn't exist - throw an exception
            Throw New Win32Exception(0, "High speed timer not availible on this system!")
        End If
    End Sub

    Public Function CaptureTime() As Long Implements ITimer.CaptureTime
        ' Copying before reading keeps the old stamp, and reversing these lines would make both
        ' stamps equal.
        mlngLastCapturedTime = mlngCapturedTime
        QueryPerformanceCounter(mlngCapturedTime)
        Return mlngCapturedTime
    End Function

    Public Function GetTimeInfo(ByVal Info As TimeInformation) As Long Implements ITimer.GetTimeInfo
        ' Aliases in TimeInformation share these values, and any value matching no case returns 0.
        Select Case Info
            Case TimeInformation.CapturedTime
                Return mlngCapturedTime
            Case TimeInformation.Duration
                Dim duration As Long
                QueryPerformanceCounter(duration) 'get the latest time
                Return (duration - mlngCapturedTime)
            Case TimeInformation.DurationSincePreviousCapture
                Dim duration As Long
                QueryPerformanceCounter(duration) 'get the latest time
                Return (duration - mlngLastCapturedTime)
            Case TimeInformation.Frequency
                Return mlngFrequency
            Case TimeInformation.PreviousCapturedTime
                Return mlngLastCapturedTime
            Case TimeInformation.SystemTime
                Dim sysTime As Long
                QueryPerformanceCounter(sysTime) 'get the latest time
                Return sysTime
            Case TimeInformation.StartTime
                Return mlngStartTime
            Case TimeInformation.DurationSinceStart
                Dim duration As Long
                QueryPerformanceCounter(duration) 'get the latest time
                Return (duration - mlngStartTime)
        End Select

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' New takes a fresh stamp, and the four assignments then overwrite it so the copy reports
        ' the original's times.
        Dim copy As New HiResolutionTimer()

        copy.mlngCapturedTime = mlngCapturedTime
        copy.mlngFrequency = mlngFrequency
        copy.mlngLastCapturedTime = mlngLastCapturedTime
        copy.mlngStartTime = mlngStartTime

        Return copy
    End Function
End Class
