'-----------------------------------------------------------
'purpose:   Absolute time management class
'-----------------------------------------------------------
Option Explicit On
Option Strict On

''' <summary>
''' Keeps a scaled clock: each Update advances CurrentTime by the real time elapsed since LastTime
''' times TimeStep, so 0.5 runs at half speed, 0 pauses and a negative step runs backward.
''' </summary>
<CLSCompliant(True)> _
Public Class TimeController
    '-----------------------------------------------------------
#Region "Declarations"
    '-----------------------------------------------------------
    Protected Friend mlngCurrentTime As Long
    Protected Friend msngTimeStep As Single = 1.0F
    Protected Friend mlngLastTime As Long
#End Region

    '-----------------------------------------------------------
#Region "Methods"
    '-----------------------------------------------------------
#Region "   Initialization"
    '-----------------------------------------------------------
#End Region

#Region "   Update"
    ''' <summary>
    ''' A Time not above LastTime is ignored entirely, and setting LastTime directly changes the
    ''' base the next step measures from.
    ''' </summary>
    Public Sub Update(ByVal Time As Long)
        ' only move forward in time
        If Time > mlngLastTime Then
            'set current time
            Try
                ' With LastTime 1000, Time 1500 and TimeStep 2, CurrentTime grows by 1000; CLng
                ' rounds the Single product, so tiny steps can add zero.
                mlngCurrentTime += CLng((Time - mlngLastTime) * TimeStep)
            Catch overflowEx As OverflowException
                ' Clamped to the limit in the direction of the step.
                If TimeStep < 0 Then mlngCurrentTime = Long.MinValue Else mlngCurrentTime = Long.MaxValue
            End Try
            ' Stored even after clamping, so the next call measures from this Time.
            mlngLastTime = Time ' store last time
        End If
    End Sub
#End Region

#End Region

    '-----------------------------------------------------------
#Region "Properties"
    '-----------------------------------------------------------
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

#End Region

End Class
