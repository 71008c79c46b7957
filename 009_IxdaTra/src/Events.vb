' Gathers the engine's notifications into one object. It exposes public events for task changes,
' rendering, pause and continue, clearing, and swapping the timer or renderer, and pairs each
' event with a Protected Friend Do method that raises it. Code in the same assembly, or in a
' derived class, calls a Do method with the sender and an argument object, and every attached
' handler runs synchronously on the calling thread. Each Do method catches and discards
' exceptions, so a throwing handler never reaches the caller, but handlers after it in the list
' are skipped for that raise. Argument objects are passed by reference, so the caller sees any
' change a handler makes.
Imports System.Threading
Imports lanlaFen
Imports System.Windows.Forms
Imports System.ComponentModel

Imports IxdaTra.Interfaces.Tasks
Public Class Events

    ''' <summary>
    ''' Each Before/after pair uses one argument type, so the same object can be handed to both
    ''' raises. These task events carry no Cancel flag, unlike BeforeRender and
    ''' BeforeAllTaskCleared.
    ''' </summary>
    Public Event BeforeTaskAdded(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IEngineTask))
    Public Event TaskAdded(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IEngineTask))
    Public Event BeforeTaskInserted(ByVal Sender As Object, ByVal e As TaskInsertedEventArgs)
    Public Event TaskInserted(ByVal Sender As Object, ByVal e As TaskInsertedEventArgs)
    Public Event BeforeTaskRemoved(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IEngineTask))
    Public Event TaskRemoved(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IEngineTask))
    Public Event BeforeTaskSwapped(ByVal Sender As Object, ByVal e As TasksSwappedEventArgs)
    Public Event TaskSwapped(ByVal Sender As Object, ByVal e As TasksSwappedEventArgs)

    Public Event ResetTotalLoopCount(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Long))

    ''' <summary>
    ''' A handler may set Cancel to True, but nothing in this class reads it. The caller of
    ''' DoBeforeRender must check e.Cancel after the call returns.
    ''' </summary>
    Public Event BeforeRender(ByVal Sender As Object, ByVal e As CancelEventArgs)
    Public Event AfterRender(ByVal Sender As Object, ByVal e As EventArgs)

    Public Event Paused(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event Continuing(ByVal Sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' The per-priority pair carries an EngineTaskPriority value. The all-tasks pair carries no
    ''' value, and only its Before event can be cancelled.
    ''' </summary>
    Public Event BeforeClearTasks(ByVal Sender As Object, ByVal e As ValueEventArgs(Of EngineTaskPriority))
    Public Event TasksCleared(ByVal Sender As Object, ByVal e As ValueEventArgs(Of EngineTaskPriority))
    Public Event BeforeAllTaskCleared(ByVal Sender As Object, ByVal e As CancelEventArgs)
    Public Event AllTasksCleared(ByVal Sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' The timer and renderer each have three events: a Before event with ValueChangedEventArgs, a
    ''' Changed event with a single value, and a Canceled event with plain EventArgs.
    ''' </summary>
    Public Event BeforeTimerChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of lanlaFen.ITimer))
    Public Event TimerChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of lanlaFen.ITimer))
    Public Event TimerChangeCanceled(ByVal Sender As Object, ByVal e As EventArgs)

    Public Event BeforeRendererChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of IRenderer))
    Public Event RendererChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IRenderer))
    Public Event RendererChangeCanceled(ByVal Sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Raising with no handlers attached does nothing. A handler's exception is caught and dropped,
    ''' so the caller carries on as if the raise succeeded; every Do method below follows this
    ''' pattern.
    ''' </summary>
    Protected Friend Sub DoBeforeTaskAdded(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IEngineTask))
        Try
            RaiseEvent BeforeTaskAdded(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoTaskAdded(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IEngineTask))
        Try
            RaiseEvent TaskAdded(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoBeforeTaskInserted(ByVal Sender As Object, ByVal e As TaskInsertedEventArgs)
        Try
            RaiseEvent BeforeTaskInserted(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoTaskInserted(ByVal Sender As Object, ByVal e As TaskInsertedEventArgs)
        Try
            RaiseEvent TaskInserted(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoBeforeTaskRemoved(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IEngineTask))
        Try
            RaiseEvent BeforeTaskRemoved(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoTaskRemoved(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IEngineTask))
        Try
            RaiseEvent TaskRemoved(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoResetTotalLoopCount(ByVal Sender As Object, ByVal e As ValueEventArgs(Of Long))
        Try
            RaiseEvent ResetTotalLoopCount(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoBeforeTaskSwapped(ByVal Sender As Object, ByVal e As TasksSwappedEventArgs)
        Try
            RaiseEvent BeforeTaskSwapped(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoTaskSwapped(ByVal Sender As Object, ByVal e As TasksSwappedEventArgs)
        Try
            RaiseEvent TaskSwapped(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' If a handler sets e.Cancel and then throws, Cancel stays set, while any handler after it
    ''' never runs and cannot change it.
    ''' </summary>
    Protected Friend Sub DoBeforeRender(ByVal Sender As Object, ByVal e As CancelEventArgs)
        Try
            RaiseEvent BeforeRender(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoAfterRender(ByVal Sender As Object, ByVal e As EventArgs)
        Try
            RaiseEvent AfterRender(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoPaused(ByVal Sender As Object, ByVal e As EventArgs)
        Try
            RaiseEvent Paused(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoContinuing(ByVal Sender As Object, ByVal e As EventArgs)
        Try
            RaiseEvent Continuing(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoBeforeClearTasks(ByVal Sender As Object,
                                            ByVal e As ValueEventArgs(Of EngineTaskPriority))

        Try
            RaiseEvent BeforeClearTasks(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoTasksCleared(ByVal Sender As Object, ByVal e As ValueEventArgs(Of EngineTaskPriority))
        Try
            RaiseEvent TasksCleared(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handlers run in attach order, and a later handler can reset Cancel to False. The caller acts
    ''' on the final value once this returns.
    ''' </summary>
    Protected Friend Sub DoBeforeAllTasksCleared(ByVal Sender As Object,
                                                 ByVal e As CancelEventArgs)

        Try
            RaiseEvent BeforeAllTaskCleared(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoAllTasksCleared(ByVal Sender As Object, ByVal e As EventArgs)
        Try
            RaiseEvent AllTasksCleared(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The caller's own ValueChangedEventArgs instance goes to the handlers, so any state they
    ''' change on it is what the caller reads afterwards.
    ''' </summary>
    Protected Friend Sub DoBeforeTimerChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of ITimer))
        Try
            RaiseEvent BeforeTimerChange(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoTimerChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of ITimer))
        Try
            RaiseEvent TimerChanged(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoTimerChangeCanceled(ByVal Sender As Object, ByVal e As EventArgs)
        Try
            RaiseEvent TimerChangeCanceled(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoBeforeRendererChange(ByVal Sender As Object, ByVal e As ValueChangedEventArgs(Of IRenderer))
        Try
            RaiseEvent BeforeRendererChange(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Protected Friend Sub DoRendererChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of IRenderer))
        Try
            RaiseEvent RendererChanged(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Passes plain EventArgs, so handlers get nothing but the sender.
    ''' </summary>
    Protected Friend Sub DoRendererChangeCanceled(ByVal Sender As Object, ByVal e As EventArgs)
        Try
            RaiseEvent RendererChangeCanceled(Sender, e)
        Catch ex As Exception

        End Try
    End Sub

End Class
