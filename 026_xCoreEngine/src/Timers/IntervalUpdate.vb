' Raises IntervalEllapsed at most once per Update call, when more than Frequency / Interval units
' of an ITimer source have passed since the last firing. The caller must poll Update repeatedly,
' because nothing fires on its own. Update reads the source's SystemTime and Frequency and records
' each firing in the previous-time field. After Dispose the source is dropped and Update does
' nothing.
Namespace Timers
  Public Class IntervalUpdate
    Implements IDisposable

#Region " Events "
    Public Event IntervalEllapsed()
#End Region

#Region " Class Members "
    ''' <summary>
    ''' Starts at 0, so with the default tick-based Timer the first Update fires at once.
    ''' </summary>
    Protected Friend mintPreviousTime As Long
    Protected Friend mintCapturedTime As Long
    ''' <summary>
    ''' Firings per second, used as the divisor of Frequency; 0 gives an infinite threshold, so
    ''' nothing fires.
    ''' </summary>
    Protected Friend mintInterval As Long = 1
    Protected Friend mobjTimer As ITimer
    Protected Friend mblnRaiseExceptions As Boolean = False
#End Region

#Region " Disposing "
    Private disposed As Boolean = False
#End Region

#Region " Properties "
    Public Overridable Property RaiseExceptions() As Boolean
      Get
        Return mblnRaiseExceptions
      End Get
      Set(ByVal value As Boolean)
        mblnRaiseExceptions = value
      End Set
    End Property
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' With the default Timer (Frequency 10,000,000) and Interval 4, it fires once more than
    ''' 2,500,000 ticks have passed; the previous time is reset to the capture rather than advanced
    ''' by one interval, so lateness is not caught up.
    ''' </summary>
    Public Overridable Sub Update()
      Dim e As Exception

      If Not disposed Then
        If (mobjTimer Is Nothing) Then Return

        'Capture the current time of the timer
        mintCapturedTime = mobjTimer.GetTimeInfo(TimeInformation.SystemTime)

        'Compare the last capture time with the current time, the elapsed time is added to the last captured time
        If (mintCapturedTime > mintPreviousTime + (mobjTimer.GetTimeInfo(TimeInformation.Frequency) / mintInterval)) Then

          Try
            'Dispatch the current method event (if listeners are availible)
            RaiseEvent IntervalEllapsed()
          Catch ex As Exception
            e = ex
            ' A rethrown exception skips updating the previous time, so the next Update fires
            ' again.
            If (mblnRaiseExceptions) Then
              Throw e
            End If
          End Try

          'Store the captured time in the previous captured time
          mintPreviousTime = mintCapturedTime

        End If
      End If
    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property CapturedTime() As Long
      Get
        Return mintCapturedTime
      End Get
    End Property

    Public ReadOnly Property PreviousTime() As Long
      Get
        Return mintPreviousTime
      End Get
    End Property

    ''' <summary>
    ''' A new value applies from the next Update and is measured from the last firing.
    ''' </summary>
    Public Overridable Property Interval() As Long
      Get
        Return mintInterval
      End Get
      Set(ByVal value As Long)
        mintInterval = value
      End Set
    End Property
#End Region

#Region " Constructors "
    Public Sub New(ByVal Timer As ITimer, Optional ByVal Interval As Long = 1)
      Call MyBase.New()

      'Reference the timer and set the interval
      mobjTimer = Timer
      mintInterval = Interval

    End Sub

    Public Sub New(Optional ByVal Interval As Long = 1)
      Call MyBase.New()

      mobjTimer = New xCoreEngine.Timers.Timer

      'set the interval
      mintInterval = Interval

    End Sub
#End Region

#Region " Disposing "
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
      If Not Me.disposed Then
        If disposing Then
          mobjTimer = Nothing
        End If
      End If
      Me.disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region

  End Class
End Namespace
