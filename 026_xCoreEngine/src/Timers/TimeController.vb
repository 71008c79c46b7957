Namespace Timers
  ''' <summary>
  ''' Builds a scaled clock: each forward step of the source time is multiplied by TimeStep and
  ''' added to CurrentTime.
  ''' </summary>
  Public Class TimeController

    'We will use a multiplier on the time update.
    'This will allow us to play with the timestep
    Public Sub New()
      Call MyBase.New()

      'Set the initial time step
      msngTimeStep = 1
    End Sub

    Protected Friend mlngCurrentTime As Long
    Protected Friend msngTimeStep As Single
    ''' <summary>
    ''' LastTime starts at 0, so the first Update adds the whole Time value unless LastTime is set
    ''' first.
    ''' </summary>
    Protected Friend mlngLastTime As Long


    Public Sub Update(ByVal Time As Long)
      'Check if the current time is greater than the last time
      If Time > mlngLastTime Then
        'Calculate the elapsed time (with respect to overflow)
        'And multiply with the current timestep, add the value the to current time
        Try
          ' TimeStep is first rounded to a whole number, so 0.5 adds nothing. Going from 1000 to
          ' 1500 with a step of 2 adds 1000.
          mlngCurrentTime += ((Time - mlngLastTime) * CLng(TimeStep))

        Catch ex As OverflowException
          'will overflow, clamp it to the limit in the direction of the step
          If TimeStep < 0 Then mlngCurrentTime = Int64.MinValue Else mlngCurrentTime = Int64.MaxValue
        End Try

        'Was the time greater? Then increment the last time appropiately
        mlngLastTime = Time
      End If
    End Sub

    Public Property CurrentTime() As Long
      Get
        Return mlngCurrentTime
      End Get
      Set(ByVal value As Long)
        mlngCurrentTime = value
      End Set
    End Property

    Public Property TimeStep() As Single
      Get
        Return msngTimeStep
      End Get
      Set(ByVal value As Single)
        msngTimeStep = value
      End Set
    End Property

    Public Property LastTime() As Long
      Get
        Return mlngLastTime
      End Get
      Set(ByVal value As Long)
        mlngLastTime = value
      End Set
    End Property


  End Class
End Namespace
