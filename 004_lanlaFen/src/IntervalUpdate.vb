Option Explicit On
Option Strict On

''' <summary>
''' A simple class to handle time-delayed calls.
''' This class can be used to chop up a function call into a series
''' of partial calls, each performed after a certain amount of time has passed.
''' </summary>
''' <remarks></remarks>
Public Class IntervalUpdate
    Implements IDisposable

    ''' <summary>
    ''' event raised after the interval ends
    ''' </summary>
    ''' <remarks></remarks>
    Public Event IntervalEllapsed()

    ''' <summary>
    ''' PreviousTime starts at 0, so the first Update with a timer raises the event.
    ''' </summary>
    Protected Friend mintPreviousTime As Long
    Protected Friend mintCapturedTime As Long
    ''' <summary>
    ''' This is measured in the timer's ticks. The default of 1 fires on almost every Update.
    ''' </summary>
    Protected Friend mintInterval As Long = 1
    Protected Friend mobjTimer As ITimer
    Protected Friend mblnRaiseExceptions As Boolean = False
    Private disposed As Boolean = False

    ''' <summary>
    ''' Gets or sets whether the class will forward any exceptions 
    ''' that occur while the interval event is handled.
    ''' </summary>
    ''' <value>True if the Update() method will rethrow any exceptions, false if it will ignore the exception and function normally.</value>
    ''' <remarks></remarks>
    Public Overridable Property RaiseExceptions() As Boolean
        Get
            Return mblnRaiseExceptions
        End Get
        Set(ByVal value As Boolean)
            mblnRaiseExceptions = value
        End Set
    End Property

    ''' <summary>
    ''' Updates the object, and raises the IntervalEllapsed event if necessary.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub Update()
        ' After disposal, Update does nothing.
        If Me.disposed Then Return
        ' A Nothing timer is accepted by the constructor; Update then never fires.
        If mobjTimer Is Nothing Then Return

        ' For example, with PreviousTime 1000 and Interval 500, the event fires once the captured
        ' time reaches 1501.
        mintCapturedTime = mobjTimer.GetTimeInfo(TimeInformation.SystemTime)

        ' Whether the event should be fired is decided by the Interval property
        If mintCapturedTime > mintPreviousTime + mintInterval Then
            Try
                RaiseEvent IntervalEllapsed()
            Catch ex As Exception
                If mblnRaiseExceptions Then
                    ' When the exception is rethrown, PreviousTime is not updated, so the next
                    ' Update raises the event again.
                    Throw ex
                End If
            End Try
            ' This is reached only when the handler succeeded or its exception was swallowed.
            mintPreviousTime = mintCapturedTime
        End If
    End Sub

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
    ''' Gets or sets the time after which we want the IntervalEllapsed event to be raised.
    ''' </summary>
    ''' <value>Time interval</value>
    ''' <remarks></remarks>
    Public Overridable Property Interval() As Long
        Get
            Return mintInterval
        End Get
        Set(ByVal value As Long)
            ' A new value applies from the next Update and is measured from the last firing.
            mintInterval = value
        End Set
    End Property

#Region "Construct/Destruct"
    ''' <summary>
    ''' Creates a new instance of IntervalUpdate.
    ''' </summary>
    ''' <param name="Timer">Object that implements ITimer.  </param>
    ''' <param name="Interval">Interval at which to raise the IntervalEllapsed event.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Timer As ITimer, Optional ByVal Interval As Long = 1L)
        mobjTimer = Timer
        mintInterval = Interval

    End Sub

    ''' <summary>
    ''' Creates a new instance of IntervalUpdate.
    ''' </summary>
    ''' <param name="Interval">Interval at which to raise the IntervalEllapsed event.</param>
    ''' <remarks>The default behavior when using this constructor is to create a new Timer object to track the time</remarks>
    Public Sub New(Optional ByVal Interval As Long = 1)
        ' The default Timer counts 100-nanosecond ticks, so an Interval of 10,000,000 is one
        ' second.
        mobjTimer = New Timer()
        mintInterval = Interval
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' make sure object is released
                mobjTimer = Nothing
            End If

        End If
        Me.disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
