' Defines what an engine task exposes: an enabled flag and a priority, each with events raised
' before and after a change, plus start and end times and an Execute entry point.
Option Explicit On
Option Strict On
Option Infer Off

Imports IxdaTra.Utility
Imports CommonEventArgs

Public Interface IEngineTask
    ''' <summary>
    ''' The Before events carry the old and proposed values, while the After events carry only the
    ''' resulting value.
    ''' </summary>
    Event BeforeEnabledChange(ByVal sender As Object, ByVal e As BooleanChangeEventArgs)
    Event AfterEnabledChange(ByVal sender As Object, ByVal e As BooleanEventArgs)
    Event BeforePriorityChange(ByVal sender As Object, ByVal e As PriorityChangeEventArgs)
    Event AfterPriorityChange(ByVal sender As Object, ByVal e As PriorityEventArgs)
    Property Enabled() As Boolean
    Property ExceededLastAllottedExecutionTime() As Boolean
    Property LastEndTime() As Long
    Property LastStartTime() As Long
    Property Priority() As EngineTaskPriority
    Sub Execute(ByVal sender As Object, ByVal e As EngineTaskExecuteEventArgs)
End Interface
