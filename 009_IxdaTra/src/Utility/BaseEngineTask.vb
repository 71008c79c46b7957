Option Explicit On
Option Strict On
Option Infer Off

Imports CommonEventArgs
Imports Microsoft.Win32

Namespace Utility
    ''''''''
    ' Wrapper for all base behavior in engine tasks.
    ' Provides setters and getters for settings as needed.
    Public Class BaseEngineTask
        Inherits System.Object
        Implements IEngineTask

        ''' <summary>
        ''' Defaults are enabled, not exceeded and Medium (2) priority; both times start at 0.
        ''' Subclasses can write these fields directly without raising any change events.
        ''' </summary>
        Protected Friend mblnEnabled As Boolean = True,
                         mblnExceededLastAllottedExecutionTime As Boolean = False,
                         mlngLastEndTime,
                         mlngLastStartTime As Long,
                         mingPriority As EngineTaskPriority = EngineTaskPriority.Medium

        ''''''''
        ' Constructor just resets to default settings
        Public Sub New()
        End Sub

        ''''''''
        ' Event fired after the Enabled state has been changed.
        Public Event AfterEnabledChange(ByVal sender As Object, ByVal e As BooleanEventArgs) Implements IEngineTask.AfterEnabledChange
        ''''''''
        ' Event fired after the Priority has been changed.
        Public Event AfterPriorityChange(ByVal sender As Object, ByVal e As PriorityEventArgs) Implements IEngineTask.AfterPriorityChange
        ''''''''
        ' Event fired before the Enabled state is changed.
        Public Event BeforeEnabledChange(ByVal sender As Object, ByVal e As BooleanChangeEventArgs) Implements IEngineTask.BeforeEnabledChange
        ''''''''
        ' Event fired before the Priority is changed
        Public Event BeforePriorityChange(ByVal sender As Object, ByVal e As PriorityChangeEventArgs) Implements IEngineTask.BeforePriorityChange

        ''''''''
        ' Excution method - does nothing
        Public Overridable Sub Execute(ByVal sender As Object, ByVal e As EngineTaskExecuteEventArgs) Implements IEngineTask.Execute
        End Sub

        ''''''''
        ' Indicates if this task is enabled (allowed to execute)
        Public Overridable Property Enabled() As Boolean Implements IEngineTask.Enabled
            Get
                Return mblnEnabled
            End Get
            Set(value As Boolean)
                ' The old value is captured before listeners run. Events fire even when the new
                ' value equals the current one.
                Dim e As New BooleanChangeEventArgs(mblnEnabled, value)

                ' An exception from a listener is swallowed and stops later handlers in the
                ' invocation list. The change still proceeds unless Cancel was already set.
                Try
                    RaiseEvent BeforeEnabledChange(Me, e)
                Catch ex As Exception
                End Try

                ' A cancelled change leaves the field as it was and raises no After event.
                If (e.Cancel) Then
                    e = Nothing
                Else
                    ' The stored value is read from e.NewValue rather than from value.
                    mblnEnabled = e.NewValue
                    e = Nothing

                    Try
                        ' After listeners see the value actually stored. Their exceptions are also
                        ' ignored.
                        RaiseEvent AfterEnabledChange(Me, New BooleanEventArgs(mblnEnabled))
                    Catch ex As Exception
                    End Try
                End If
            End Set
        End Property

        ''''''''
        ' Indicates that this task execution exceeded its last allothed execution timeslice
        Public Overridable Property ExceededLastAllottedExecutionTime() As Boolean Implements IEngineTask.ExceededLastAllottedExecutionTime
            Get
                Return mblnExceededLastAllottedExecutionTime
            End Get
            Set(value As Boolean)
                ' No event of its own: the Enabled events are for Enabled only.
                mblnExceededLastAllottedExecutionTime = value
            End Set
        End Property

        ''''''''
        ' Get or set the time when this task last completed execution
        Public Overridable Property LastEndTime() As Long Implements IEngineTask.LastEndTime
            Get
                Return mlngLastEndTime
            End Get
            Set(ByVal value As Long)
                mlngLastEndTime = value
            End Set
        End Property

        ''''''''
        ' Get or set the time when this task last began execution
        Public Overridable Property LastStartTime() As Long Implements IEngineTask.LastStartTime
            Get
                Return mlngLastStartTime
            End Get
            Set(ByVal value As Long)
                mlngLastStartTime = value
            End Set
        End Property

        ''''''''
        ' Get or set the priory of this instance
        Public Overridable Property Priority() As EngineTaskPriority Implements IEngineTask.Priority
            Get
                Return mingPriority
            End Get
            Set(ByVal value As EngineTaskPriority)
                ' This setter follows the same before, cancel and after sequence as Enabled. There
                ' is no range check, so any integer cast to EngineTaskPriority is stored.
                Dim e As New PriorityChangeEventArgs(mingPriority, value)

                Try
                    RaiseEvent BeforePriorityChange(Me, e)
                Catch ex As Exception
                End Try

                If (e.Cancel) Then
                    e = Nothing
                Else
                    ' The stored value is taken from e.NewValue, not from value.
                    mingPriority = e.NewValue
                    e = Nothing

                    Try
                        RaiseEvent AfterPriorityChange(Me, New PriorityEventArgs(mingPriority))
                    Catch ex As Exception
                    End Try
                End If
            End Set
        End Property

    End Class
End Namespace
