Option Explicit On
Option Strict On

''' <summary>
''' This class is a helper class for timing events to occur over time.
''' </summary>
Public Class TimedEvents(Of TKey)
    Implements IDisposable

#Region "Declarations"
    ''' <summary>
    ''' Raised only for intervals that were added with RaiseEvents True.
    ''' </summary>
    Public Event IntervalEllapsed(ByVal ID As TKey)
    Public Event ExceptionDuringIntervalEllapsed(ByVal ID As TKey, ByVal e As System.Exception)
    Public Event ExceptionDuringMethodInvoke(ByVal ID As TKey, ByVal e As System.Exception)

    ''' <summary>
    ''' This stays 0 until the first Update, so intervals added before then are measured from 0.
    ''' </summary>
    Protected Friend mintCapturedTime As Long
    Protected Friend mobjTimer As ITimer

    ''' <summary>
    ''' Keyed by ID, so each ID holds exactly one interval.
    ''' </summary>
    Private mobjItems As New Dictionary(Of TKey, IntervalStruct)
    Private disposed As Boolean = False

    ''' <summary>
    ''' Delegate for the method that will be invoked when the interval ellapses.
    ''' </summary>
    ''' <remarks></remarks>
    Public Delegate Sub MethodCall()

    ''' <summary>
    ''' Class that stores information about each interval that has been added to this instance.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class IntervalStruct
        ''' <summary>
        ''' Last time that the interval ellapsed.
        ''' </summary>
        ''' <remarks></remarks>
        Public PreviousTime As Long

        ''' <summary>
        ''' Length of the interval.
        ''' </summary>
        ''' <remarks></remarks>
        Public Interval As Single


        ''' <summary>
        ''' Identifier of the interval.
        ''' </summary>
        ''' <remarks></remarks>
        Public ID As TKey

        ''' <summary>
        ''' True to call the method, false to not
        ''' </summary>
        ''' <remarks></remarks>
        Public CallDelegate As Boolean

        ''' <summary>
        ''' True to raise the event, false to not.
        ''' </summary>
        ''' <remarks></remarks>
        Public DoRaiseEvent As Boolean

        ''' <summary>
        ''' The method to invoke when the interval ellapses
        ''' </summary>
        ''' <remarks></remarks>
        Public MethodReference As MethodCall
    End Class

#End Region

#Region "Properties"
    Public Property Timer() As ITimer
        Get
            Return mobjTimer
        End Get
        Set(ByVal value As ITimer)
            mobjTimer = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Add a time interval for this instance that will raise an event and/or invoke a method when run.
    ''' </summary>
    ''' <param name="Interval">Length of the interval</param>
    ''' <param name="ID">Identifier of the interval.</param>
    ''' <param name="RaiseEvents">Raise an event after the interval ellapses for a given ID.</param>
    ''' <param name="Method">Method to invoke after the interval ellapses for a given ID.</param>
    ''' <remarks>If you intend to only call a method use Nothing in VB or null in C# for the id parameter</remarks>
    Public Sub AddInterval(ByVal Interval As Single, ByVal ID As TKey, Optional ByVal RaiseEvents As Boolean = True, Optional ByVal Method As MethodCall = Nothing)
        If disposed Then Return

        Dim info As New IntervalStruct

        ' A new interval counts from the last Update's snapshot, not from the current time.
        info.PreviousTime = mintCapturedTime
        info.Interval = Interval
        info.ID = ID
        info.DoRaiseEvent = RaiseEvents
        ' Records whether a method was supplied at all; Update checks this flag along with the
        ' reference.
        info.CallDelegate = Not IsNothing(Method)
        info.MethodReference = Method

        ' Dictionary.Add throws ArgumentException when the ID already exists. It throws
        ' ArgumentNullException when a reference-type ID is Nothing.
        mobjItems.Add(info.ID, info)
    End Sub

    ''' <summary>
    ''' Removes an interval by the given ID.
    ''' </summary>
    ''' <param name="ID">key to use when finding which item to remove</param>
    ''' <remarks>This method returns true if the key was found and removed, or false if it didn't exist.</remarks>
    Public Function RemoveInterval(ByVal ID As TKey) As Boolean
        If disposed Then Return False

        ' An unknown ID returns False instead of throwing.
        If Not mobjItems.ContainsKey(ID) Then
            Return False
        Else
            mobjItems.Remove(ID)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Removes all intervals from this instance.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        If disposed Then Return

        mobjItems.Clear()
    End Sub

    ''' <summary>
    ''' Updates the timed events.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub Update()
        If disposed Then Return

        ' With no timer, intervals never fire, and CapturedTime keeps its old value.
        If mobjTimer Is Nothing Then Return

        ' Every interval in this pass is compared against this one snapshot. Handlers must not add
        ' or remove intervals during Update, because changing the dictionary while it is
        ' enumerated throws InvalidOperationException. An interval fires only once the time is
        ' strictly past PreviousTime plus Interval, in timer ticks. For example, with PreviousTime
        ' 1000 and Interval 500, it fires from 1501.
        mintCapturedTime = mobjTimer.GetTimeInfo(TimeInformation.SystemTime)

        ' iterate through intervals and raise events/call methods
        For Each interval As IntervalStruct In mobjItems.Values

            ' should fire? 
            If mintCapturedTime > interval.PreviousTime + CLng(interval.Interval) Then
                ' do we need to raise an event?
                If interval.DoRaiseEvent Then
                    ' Handler exceptions are caught so that one failing interval cannot stop the
                    ' others or skip the PreviousTime reset.
                    Try
                        ' raise event
                        RaiseEvent IntervalEllapsed(interval.ID)
                    Catch ex As Exception
                        ' Exceptions thrown by the error handler itself are discarded, so Update
                        ' never throws because of a handler.
                        Try
                            ' raise another event to notify of error
                            RaiseEvent ExceptionDuringIntervalEllapsed(interval.ID, ex)

                        Catch innerex As Exception
                            ' do nothing
                        End Try
                    End Try
                End If

                ' call the method?
                If interval.CallDelegate And Not IsNothing(interval.MethodReference) Then
                    ' The method still runs even when the event handler for the same interval
                    ' failed.
                    Try
                        'call method
                        interval.MethodReference()
                    Catch ex As Exception
                        Try
                            ' raise another event to notify of error
                            RaiseEvent ExceptionDuringMethodInvoke(interval.ID, ex)

                        Catch innerex As Exception
                            ' do nothing
                        End Try
                    End Try
                End If

                ' update the time interval
                interval.PreviousTime = mintCapturedTime

            End If
        Next
    End Sub

    Public ReadOnly Property CapturedTime() As Long
        Get
            Return mintCapturedTime
        End Get
    End Property
#End Region

#Region "Construct/Destruct"
    Public Sub New(ByVal Timer As ITimer)
        mobjTimer = Timer
    End Sub

    Public Sub New()
        ' The default Timer counts 100-nanosecond ticks, so an Interval of 10,000,000 is one
        ' second.
        mobjTimer = New lanlaFen.Timer()
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                mobjTimer = Nothing
                mobjItems.Clear()
                mobjItems = Nothing
            End If

        End If
        ' After disposal, every public method returns without doing any work.
        Me.disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
