' Keeps any number of polled intervals, each identified by a Guid, that fire an event, a delegate
' or both when their span of an ITimer source has passed. AddInterval stores an entry stamped with
' the last capture; each Update call reads the source's SystemTime, tests every entry, dispatches,
' and writes the entry back with the new time. Errors from handlers or delegates are reported
' through the two exception events rather than thrown. Nothing fires between Update calls, and
' after Dispose every public method does nothing.
Namespace Timers
  Public Class TimedEvents
    Implements IDisposable

#Region " Structure Declarations "
    ''' <summary>
    ''' Value type: Update works on a copy and must store it back for the new PreviousTime to
    ''' persist.
    ''' </summary>
    Private Structure IntervalStruct
      Dim PreviousTime As Long
      ''' <summary>
      ''' Firings per second; the span is Frequency / Interval, e.g. 10,000,000 / 0.5 = 20,000,000
      ''' ticks with the default Timer.
      ''' </summary>
      Dim Interval As Single
      Dim ID As Guid
      Dim CallDelegate As Boolean
      Dim DoRaiseEvent As Boolean
      Dim MethodReference As MethodCall
    End Structure
#End Region

#Region " Events "

    Public Event IntervalEllapsed(ByVal ID As Guid)
    Public Event ExceptionDuringIntervalEllapsed(ByVal ID As Guid, ByVal e As Exception)
    Public Event ExceptionDuringMethodInvoke(ByVal ID As Guid, ByVal e As Exception)
#End Region

#Region " Delegates "
    Public Delegate Sub MethodCall()
#End Region

#Region " Class Members "
    Protected Friend mintCapturedTime As Long
    Protected Friend mobjTimer As ITimer
    Private mobjItems As New Hashtable
#End Region

#Region " Disposing "
    Private disposed As Boolean = False
#End Region

#Region " Public Methods "

#Region " Add "
    Public Property Timer() As ITimer
      Get
        Return mobjTimer
      End Get
      Set(ByVal value As ITimer)
        mobjTimer = value
      End Set
    End Property

    ''' <summary>
    ''' New entries start from the last Update's capture, which is 0 before any Update. After
    ''' Dispose nothing is added and Guid.Empty is returned.
    ''' </summary>
    Public Function AddInterval(ByVal Interval As Single, Optional ByVal RaiseEvents As Boolean = True, Optional ByVal Method As MethodCall = Nothing) As Guid
      If Not disposed Then
        Dim item As New IntervalStruct

        item.PreviousTime = mintCapturedTime
        item.Interval = Interval
        item.ID = Guid.NewGuid
        item.DoRaiseEvent = RaiseEvents
        item.CallDelegate = Not (IsNothing(Method))
        item.MethodReference = Method

        mobjItems.Add(item.ID, item)

        Return item.ID
      End If
    End Function
#End Region

#Region " Remove "
    ''' <summary>
    ''' Returns False when the ID is unknown or after Dispose.
    ''' </summary>
    Public Function RemoveInterval(ByVal ID As Guid) As Boolean
      If Not disposed Then
        If Not (mobjItems.ContainsKey(ID)) Then
          Return False
        End If

        mobjItems.Remove(ID)

        Return True
      End If
    End Function
#End Region

#Region " Clear "
    Public Sub Clear()
      If Not disposed Then
        mobjItems.Clear()
      End If
    End Sub
#End Region

#Region " Update "
    Public Overridable Sub Update()
      If Not disposed Then
        If (mobjTimer Is Nothing) Then Return

        'Capture the current time of the timer
        mintCapturedTime = mobjTimer.GetTimeInfo(TimeInformation.SystemTime)

        'Cycle all the items
        Dim objKey As Guid
        Dim udtItem As IntervalStruct

        ' Iterating a copy of the keys lets handlers add or remove intervals without breaking the
        ' loop.
        For Each objKey In New ArrayList(mobjItems.Keys)

          'Get the current struct
          udtItem = CType(mobjItems.Item(objKey), IntervalStruct)

          'Compare the last capture time with the current time, the elapsed time is added to the last captured time
          If (mintCapturedTime > udtItem.PreviousTime + (mobjTimer.GetTimeInfo(TimeInformation.Frequency) / udtItem.Interval)) Then

            'Should we raise the event?
            If (udtItem.DoRaiseEvent) Then
              ' An exception stops later subscribers for this firing; it is passed to
              ' ExceptionDuringIntervalEllapsed, whose own errors are swallowed.
              Try
                'Dispatch the current method event (if listeners are availible)
                RaiseEvent IntervalEllapsed(udtItem.ID)
              Catch ex As Exception
                Try
                  RaiseEvent ExceptionDuringIntervalEllapsed(udtItem.ID, ex)
                Catch exc As Exception
                  'ignore any subscriber errors
                End Try
              End Try
            End If

            'should we call the method?
            If (udtItem.CallDelegate And Not (IsNothing(udtItem.MethodReference))) Then
              ' Runs after the event, whether or not DoRaiseEvent is set.
              Try
                udtItem.MethodReference.Invoke()
              Catch ex As Exception
                Try
                  RaiseEvent ExceptionDuringMethodInvoke(udtItem.ID, ex)
                Catch exc As Exception
                  'ignore any subscriber errors
                End Try
              End Try
            End If

            'Store the captured time in the previous captured time
            udtItem.PreviousTime = mintCapturedTime
            ' Written back only if still present, so an interval removed by its own handler is not
            ' re-added.
            If (mobjItems.ContainsKey(objKey)) Then mobjItems.Item(objKey) = udtItem
          End If
        Next
      End If
    End Sub
#End Region

#End Region

#Region " Properties "
    Public ReadOnly Property CapturedTime() As Long
      Get
        Return mintCapturedTime
      End Get
    End Property
#End Region

#Region " Constructor "
    Public Sub New(ByVal Timer As ITimer)
      Call MyBase.New()

      'Set initial timer
      mobjTimer = Timer

    End Sub

    Public Sub New()
      Call MyBase.New()

      'Set Initial timer
      mobjTimer = New xCoreEngine.Timers.Timer
    End Sub
#End Region

#Region " Dispose "
    ''' <summary>
    ''' Marks the object disposed even when called again; with Disposing False the timer and items
    ''' are kept.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal Disposing As Boolean)
      If Not disposed Then

        If Disposing Then
          mobjTimer = Nothing
          mobjItems.Clear()
          mobjItems = Nothing
        End If
      End If
      Me.disposed = True
    End Sub

    Public Overloads Sub Dispose() _
       Implements System.IDisposable.Dispose
      Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region

  End Class
End Namespace
