''' <summary>
''' Runs a loop that keeps tasks in one list per priority level and, in Run, walks the levels from
''' MustExecute down to CanExist. For each level it executes every enabled task, times it and checks
''' whether a frame interval has passed so the renderer should draw. A timer must be set before Run,
''' and its Speed value, cached when the Timer property raises TimerChanged, turns the target frame
''' rate into timer ticks. Adding, inserting, removing and clearing tasks raise cancelable
''' before-events and after-events through the shared Events object and keep a running task total.
''' Pause, Halt and Run only flip flags that the loop checks between tasks and levels.
''' </summary>
Public Class Engine
    Implements System.IDisposable
    ''' <summary>
    ''' Milliseconds between message pumps while paused; DoPauseLoop multiplies it by 10,000 to get
    ''' DateTime ticks, so 250 gives 2,500,000.
    ''' </summary>
    Friend mintPauseDelay As Integer = 250

    'The message pump
    Protected Friend mobjTasks() As List(Of IEngineTask)

    'Believe it or not - but these values actually get it running!!!
    Protected Friend mblnRunning As Boolean
    ''' <summary>
    ''' Set by Halt(True); it makes DoRunTasks stop after the current task instead of finishing the
    ''' level.
    ''' </summary>
    Protected Friend mblnImmediateStop As Boolean
    ''' <summary>
    ''' Target frames per second; Run waits mlngTimerFreq \ mintFPS timer ticks between renders, and
    ''' the RenderFramesPerSecond setter keeps it at 1 or more.
    ''' </summary>
    Protected Friend mintFPS As Long = 30
    Protected Friend mintActualFPS As Long
    Protected Friend mintAverageFPS(4) As Long 'Tells us the average frames per second for the past X seconds
    Protected Friend mintAverageFPSIndex As Integer 'Used to help calculate the above average FPS property
    Protected Friend mintTotalFramesRendered As Long

    Protected Friend mlngLastTotalRunTime As Long
    Protected Friend mlngAverageTotalRunTime As Long
    ''' <summary>
    ''' -1 means no frame has been rendered yet; DoRender stores the timer reading of the first
    ''' frame once.
    ''' </summary>
    Protected Friend mintTimeOfFirstRenderedFrame As Long = -1
    Protected Friend mlngLastRenderTime As Long
    Protected Friend mlngLastTotalRenderTime As Long
    Protected Friend mlngAverageTotalRenderTime As Long
    Protected Friend mlngTotalLoopCount As Long = 0
    Protected Friend WithEvents mobjEvents As Events
    Protected Friend mobjTimer As lanlaFen.ITimer
    ''' <summary>
    ''' Timer ticks per second, read from the timer's Speed value; only the TimerChanged handler
    ''' writes it, so it stays 0 until a timer is assigned through the Timer property.
    ''' </summary>
    Private mlngTimerFreq As Long
    Protected Friend mobjRenderer As IRenderer
    Protected Friend mblnPaused As Boolean = False
    Protected Friend mblnAutoUpdateTaskPriority As Boolean = True
    ''' <summary>
    ''' Sum of the counts of all level lists; GetTasks sizes its array from it, so every add,
    ''' insert, remove and clear adjusts it.
    ''' </summary>
    Protected Friend mintTotalTaskCount As Integer = 0
    Protected Friend mblnCallDispose As Boolean = True 'This option gets passed onto the tasks. If it is true then the tasks will be asked to dispose resources
    Private mblnDisposed As Boolean = False
    Public Property CallDispose() As Boolean
        Get
            Return mblnCallDispose
        End Get
        Set(ByVal value As Boolean)
            mblnCallDispose = value
        End Set
    End Property
    ''' <summary>
    ''' Clears the task lists without raising events or disposing the tasks, and restores counters
    ''' and settings to their starting values; timer and renderer are dropped without change events,
    ''' so mlngTimerFreq keeps its last value.
    ''' </summary>
    Public Sub Reset()
        For i = EngineTaskPriority.CanExist To EngineTaskPriority.MustExecute
            mobjTasks(i).Clear()
        Next
        mblnRunning = False
        mblnImmediateStop = False
        mintFPS = 30
        mintActualFPS = 0
        mintAverageFPS(0) = 0
        mintAverageFPS(1) = 0
        mintAverageFPS(2) = 0
        mintAverageFPS(3) = 0
        mintAverageFPSIndex = 0
        mintTotalFramesRendered = 0

        mlngLastTotalRunTime = 0
        mlngAverageTotalRunTime = 0
        mintTimeOfFirstRenderedFrame = -1
        mlngLastRenderTime = 0
        mlngLastTotalRenderTime = 0
        mlngAverageTotalRenderTime = 0
        mlngTotalLoopCount = 0
        mobjTimer = Nothing
        mobjRenderer = Nothing
        mblnPaused = False
        mblnAutoUpdateTaskPriority = True
        mintTotalTaskCount = 0
    End Sub
    Public Property AutoUpdateTaskPriority() As Boolean
        Get
            Return mblnAutoUpdateTaskPriority
        End Get
        Set(ByVal value As Boolean)
            mblnAutoUpdateTaskPriority = value
        End Set
    End Property
    Public Property PauseInterval() As Integer
        Get
            Return mintPauseDelay
        End Get
        Set(ByVal Value As Integer)
            ' Negative intervals become 0, which makes DoPauseLoop pump messages on almost every 1
            ' ms sleep.
            If Value < 0 Then Value = 0
            mintPauseDelay = Value
        End Set
    End Property
    ''' <summary>
    ''' Only sets the flag; Run enters DoPauseLoop after the current level finishes, and repeat
    ''' calls return early so Paused fires once per pause.
    ''' </summary>
    Public Sub Pause()
        If mblnPaused Then Exit Sub
        mblnPaused = True
        mobjEvents.DoPaused(Me, New System.EventArgs)
    End Sub
    Public Sub New()
        MyBase.New()

        ' Upper bound MustExecute gives one slot for each priority value.
        mobjTasks = New List(Of IEngineTask)(EngineTaskPriority.MustExecute) {}
        For i = EngineTaskPriority.CanExist To EngineTaskPriority.MustExecute
            mobjTasks(i) = New List(Of IEngineTask)
        Next
        mobjEvents = New Events
    End Sub
    Public Function InsertTask(ByVal Index As Integer, ByVal Task As IEngineTask, Optional ByVal Priority As EngineTaskPriority = EngineTaskPriority.Medium) As Integer
        Return DoInsertTask(Index, Task, Priority)
    End Function
    ''' <summary>
    ''' Inserts at Index within the task's priority list (List.Insert throws if Index exceeds that
    ''' list's count) and returns what IndexOf finds, which is the first occurrence if the task was
    ''' already listed there. A canceled BeforeTaskInserted returns -1 and changes nothing, and only
    ''' Cancel is read back from the handler's args. With RaiseEvents False the before-event is
    ''' skipped, but TaskInserted still fires.
    ''' </summary>
    Friend Function DoInsertTask(ByVal Index As Integer, ByVal Task As IEngineTask, Optional ByVal Priority As EngineTaskPriority = EngineTaskPriority.Medium, Optional ByVal RaiseEvents As Boolean = True) As Integer
        Dim eaIns As New TaskInsertedEventArgs(Index, Task)
        If RaiseEvents Then
            eaIns.Cancel = False
            mobjEvents.DoBeforeTaskInserted(Me, eaIns)
            If eaIns.Cancel Then Return -1
        End If
        'Add the task to the list then get the index; the task keeps the level it is listed at
        Task.Priority = Priority
        mobjTasks(Priority).Insert(Index, Task)
        DoInsertTask = mobjTasks(Priority).IndexOf(Task)
        mintTotalTaskCount += 1
        mobjEvents.DoTaskInserted(Me, New TaskInsertedEventArgs(Index, Task))
    End Function
    Public Function AddTask(ByVal Task As IEngineTask, Optional ByVal Priority As EngineTaskPriority = EngineTaskPriority.Medium) As Integer
        Return DoAddTask(Task, Priority)
    End Function
    ''' <summary>
    ''' Appends to the end of the priority list after writing Priority into the task, so ExecuteTask
    ''' can later tell whether the task changed level. Cancel and event rules match DoInsertTask,
    ''' and a task that is already listed is added again and counted twice.
    ''' </summary>
    Friend Function DoAddTask(ByVal Task As IEngineTask, Optional ByVal Priority As EngineTaskPriority = EngineTaskPriority.Medium, Optional ByVal RaiseEvents As Boolean = True) As Integer
        Dim eaAdd As New ValueEventArgs(Of IEngineTask)(Task)
        If RaiseEvents Then
            eaAdd.Cancel = False
            mobjEvents.DoBeforeTaskAdded(Me, eaAdd)
            If eaAdd.Cancel Then Return -1
        End If
        'Add the task to the list then get the index; the task keeps the level it is listed at
        Task.Priority = Priority
        mobjTasks(Priority).Add(Task)
        DoAddTask = mobjTasks(Priority).IndexOf(Task)
        mintTotalTaskCount += 1
        mobjEvents.DoTaskAdded(Me, New ValueEventArgs(Of IEngineTask)(Task))
    End Function
    Public Function RemoveTask(ByVal Task As IEngineTask) As Boolean
        Return DoRemoveTask(Task)
    End Function
    ''' <summary>
    ''' Searches levels from MustExecute down and removes the first match in the first level that
    ''' holds the task; the before-event's sender is the task, not the engine. Returns False when
    ''' canceled and, through the function's default value, when the task is in no list.
    ''' </summary>
    Friend Function DoRemoveTask(ByVal Task As IEngineTask, Optional ByVal RaiseEvents As Boolean = True) As Boolean
        Dim eaRemove As New ValueEventArgs(Of IEngineTask)(Task)
        For i = EngineTaskPriority.MustExecute To EngineTaskPriority.CanExist Step -1
            Dim fntIndex As Integer = mobjTasks(i).IndexOf(Task)
            If fntIndex <> -1 Then
                If RaiseEvents Then
                    eaRemove.Cancel = False
                    mobjEvents.DoBeforeTaskRemoved(Task, eaRemove)
                    If eaRemove.Cancel Then Return False
                End If
                mobjTasks(i).Remove(Task)
                mintTotalTaskCount -= 1
                mobjEvents.DoTaskRemoved(Me, New ValueEventArgs(Of IEngineTask)(Task))
                Return True
            End If
        Next
    End Function
    Public Function GetTasks() As IEngineTask()
        If mintTotalTaskCount = 0 Then Return Nothing
        ' Sized from the running total, so the total must equal the sum of the list counts for
        ' CopyTo to fit; tasks come out highest level first and in list order within a level.
        Dim fntReturnValue((mintTotalTaskCount - 1)) As IEngineTask
        Dim i As Integer = 0
        For d = EngineTaskPriority.MustExecute To EngineTaskPriority.CanExist Step -1
            mobjTasks(d).CopyTo(fntReturnValue, i)
            i += mobjTasks(d).Count
        Next
        Return fntReturnValue
    End Function
    Public Function GetTasks(ByVal Priority As Integer) As IEngineTask()
        ' The Integer overload checks the range before casting, then calls the enum overload.
        If Priority < EngineTaskPriority.Min Then Throw New ArgumentOutOfRangeException("Priority")
        If Priority > EngineTaskPriority.Max Then Throw New ArgumentOutOfRangeException("Priority")
        Return GetTasks(CType(Priority, EngineTaskPriority))
    End Function
    Public Function GetTasks(ByVal Priority As EngineTaskPriority) As IEngineTask()
        ' Returns Nothing when the engine has no tasks at all, but an empty array when only this
        ' level is empty, since an upper bound of -1 makes a zero-length array.
        If mintTotalTaskCount = 0 Then Return Nothing
        Dim fntReturnValue((mobjTasks(Priority).Count - 1)) As IEngineTask
        mobjTasks(Priority).CopyTo(fntReturnValue, 0)
        Return fntReturnValue
    End Function
    Public Sub ClearTasks(ByVal Priority As EngineTaskPriority)
        Dim eaClear As New ValueEventArgs(Of EngineTaskPriority)(Priority)
        mobjEvents.DoBeforeClearTasks(Me, eaClear)
        If eaClear.Cancel Then Exit Sub
        ' The count is subtracted before Clear empties the list; the tasks are not disposed.
        mintTotalTaskCount -= mobjTasks(Priority).Count
        mobjTasks(Priority).Clear()
        mobjEvents.DoTasksCleared(Me, New ValueEventArgs(Of EngineTaskPriority)(Priority))
    End Sub
    Public Sub ClearTasks()
        Dim eaClear As New System.ComponentModel.CancelEventArgs
        mobjEvents.DoBeforeAllTasksCleared(Me, eaClear)
        If eaClear.Cancel Then Exit Sub
        For i = EngineTaskPriority.MustExecute To EngineTaskPriority.CanExist Step -1
            mobjTasks(i).Clear()
        Next
        mintTotalTaskCount = 0
        mobjEvents.DoAllTasksCleared(Me, New System.EventArgs)
    End Sub
    ''' <summary>
    ''' Runs one task and records its start and end timer readings and whether it went over its
    ''' allotment. If the task changed its Priority during Execute, it is moved to the matching list
    ''' by a remove and an append without events. Because Run walks levels downwards, a task moved
    ''' to a lower level runs again later in the same pass, while one moved higher waits for the
    ''' next pass.
    ''' </summary>
    Private Sub ExecuteTask(ByVal TaskIndex As Integer, ByVal TaskExecArgs As EngineTaskExecuteEventArgs, ByVal TaskPriorityIndex As Integer, ByVal intTotalExecTime As Long)
        Dim objTask As IEngineTask = mobjTasks(TaskPriorityIndex)(TaskIndex)
        ' Disabled tasks keep their previous timing values.
        If Not objTask.Enabled Then Exit Sub

        ' One args object is shared by every task in the level, so both fields are rewritten
        ' before each call.
        TaskExecArgs.TotalAllotedExecutionTime = intTotalExecTime
        TaskExecArgs.Engine = Me

        Dim intStartTime As Long = mobjTimer.GetTimeInfo(lanlaFen.TimeInformation.TotalTimeInTicks)

        mobjTasks(TaskPriorityIndex)(TaskIndex).Execute(Me, TaskExecArgs)

        Dim intEndTime As Long = mobjTimer.GetTimeInfo(lanlaFen.TimeInformation.TotalTimeInTicks)

        objTask.LastStartTime = intStartTime
        objTask.LastEndTime = intEndTime

        'Used by some objects for example the Adaptive object. Objects that use the 
        'exceeded property will be able to determine if they have to perform a time
        'usage check. They will then use the LastTotalRunTime for determining this.
        objTask.ExceededLastAllottedExecutionTime = (intEndTime - intStartTime) > intTotalExecTime

        'Has the use changed the priority of the task?
        If objTask.Priority <> TaskPriorityIndex And mblnAutoUpdateTaskPriority Then
            'Yes - Then move the task to the correct priority
            DoRemoveTask(objTask, False)
            DoAddTask(objTask, objTask.Priority, False)
        End If
    End Sub
    ''' <summary>
    ''' Executes every task in one level and updates the running average of level run time.
    ''' StopRunning is set only when Halt(True) arrives during a task; a plain Halt lets the level
    ''' finish, and Run checks the flags afterwards.
    ''' </summary>
    Private Sub DoRunTasks(ByVal Priority As Integer, ByRef StopRunning As Boolean)
        Dim lngTotalAllotedExecutionTime As Long
        Try
            ' Each task's allotment is the average level run time minus the average render time,
            ' divided by the task count of all levels; with no tasks the division throws and the
            ' allotment stays 0. Example: (12,000 - 2,000) \ 5 gives 2,000 ticks.
            lngTotalAllotedExecutionTime = ((mlngAverageTotalRunTime - mlngAverageTotalRenderTime) \ mintTotalTaskCount)
        Catch
        End Try
        Dim lngTotalInitialDelay As Long = mobjTimer.GetTimeInfo(lanlaFen.TimeInformation.TotalTimeInTicks)
        Dim eaExec As New EngineTaskExecuteEventArgs(Me)

        Dim i As Integer = 0
        ' Count is read again on each pass because a task can leave the list during ExecuteTask.
        While i <= mobjTasks(Priority).Count - 1
            Dim objTask As IEngineTask = mobjTasks(Priority)(i)
            ExecuteTask(i, eaExec, Priority, lngTotalAllotedExecutionTime)

            If Not mblnRunning And mblnImmediateStop Then
                StopRunning = True
                Exit Sub
            End If

            ' A task that moved to another level has left this list, and the next one stands at i.
            If i < mobjTasks(Priority).Count AndAlso mobjTasks(Priority)(i) Is objTask Then i += 1
        End While

        Dim lngTotalRunTime As Long = mobjTimer.GetTimeInfo(lanlaFen.TimeInformation.TotalTimeInTicks) - lngTotalInitialDelay

        mlngLastTotalRunTime = lngTotalRunTime
        mlngTotalLoopCount += 1
        If mlngTotalLoopCount = Long.MaxValue Then mlngTotalLoopCount = 0
        ' Incremental mean shared by every level call: with an average of 100, a count of 4 and a
        ' run of 180 it becomes 100 + 80 \ 4 = 120.
        mlngAverageTotalRunTime += (lngTotalRunTime - mlngAverageTotalRunTime) \ mlngTotalLoopCount
    End Sub
    ''' <summary>
    ''' Blocks the calling thread in the main loop until Halt. While paused and running, a second
    ''' call only resumes and returns; while running and not paused it does nothing.
    ''' </summary>
    Public Sub Run()
        'Check to see if we are running and if we are paused
        If mblnPaused And mblnRunning Then
            mblnPaused = False
            mobjEvents.DoContinuing(Me, Nothing)
            Exit Sub
        ElseIf mblnRunning Then
            Exit Sub
        ElseIf mobjTimer Is Nothing Then
            ' Checked before the loop because every timing step in the loop reads the timer.
            Throw New FieldAccessException("No Timer object has been set!")
        End If

        mblnRunning = True
        mblnImmediateStop = False
        'Main loop
        Do
            Dim blnHaltExecution As Boolean = False
            'Run the tasks - The loop of shame!!!
            For i = EngineTaskPriority.MustExecute To EngineTaskPriority.CanExist Step -1
                DoRunTasks(i, blnHaltExecution)
                'Should we exit?
                If blnHaltExecution Then Exit Do
                ' A plain Halt is seen here, after the whole level has run.
                If Not mblnRunning Or mblnImmediateStop Then Exit Do
                'No - Then what else? Is the engine paused?

                If mblnPaused Then DoPauseLoop()
                ' Rendering is checked after each level, not once per pass. Example: a timer at
                ' 10,000,000 ticks per second and 30 FPS renders once more than 333,333 ticks have
                ' passed since the last render; the time is taken again after rendering, so render
                ' time does not count toward the gap.
                If mobjTimer.GetTimeInfo(lanlaFen.TimeInformation.TotalTimeInTicks) > (mlngLastRenderTime + (mlngTimerFreq \ mintFPS)) Then
                    DoRender()
                    mlngLastRenderTime = mobjTimer.GetTimeInfo(lanlaFen.TimeInformation.TotalTimeInTicks)
                End If
            Next
        Loop
        mblnRunning = False
    End Sub
    Private Sub DoPauseLoop()
        Dim PauseDelay As Long = 10000 * mintPauseDelay
        ' Stamp starts at 0, so the first pass pumps messages at once.
        Dim Stamp As Long
        ' Waits until Run clears mblnPaused, pumping the window messages once per PauseInterval so
        ' a pause on the UI thread keeps the window alive (and a handler there can call Run).
        While mblnPaused
            If (Now.Ticks - Stamp) > PauseDelay Then
                Stamp = Now.Ticks
                System.Windows.Forms.Application.DoEvents()
            End If
            System.Threading.Thread.Sleep(1)
        End While
    End Sub
    ''' <summary>
    ''' Frames are counted for the FPS figures before BeforeRender can cancel, so canceled frames
    ''' still raise the counts. Render time is measured only for frames actually drawn, but it is
    ''' averaged over the total frame count.
    ''' </summary>
    Protected Friend Sub DoRender()
        If mobjRenderer Is Nothing Then Exit Sub
        ' Static locals keep the frame counter and the last sample time between calls.
        Static FPSConter As Long, FPSSampleTimer As Long
        Dim TimeSinceInitialSample As Long = mobjTimer.GetTimeInfo(lanlaFen.TimeInformation.TotalTimeInTicks) 'NewSample

        If mintTimeOfFirstRenderedFrame = -1 Then mintTimeOfFirstRenderedFrame = TimeSinceInitialSample
        FPSConter += 1
        mintTotalFramesRendered += 1

        ' Once more than one timer second has passed since the last sample, the frames counted
        ' become the actual FPS and go into the ring buffer, whose index wraps to 0 after the last
        ' slot.
        If TimeSinceInitialSample > (FPSSampleTimer + mlngTimerFreq) Then
            mintActualFPS = FPSConter
            mintAverageFPS(mintAverageFPSIndex) = mintActualFPS
            mintAverageFPSIndex += 1
            If mintAverageFPSIndex > mintAverageFPS.Length - 1 Then mintAverageFPSIndex = 0
            FPSConter = 0
            FPSSampleTimer = TimeSinceInitialSample
        End If

        Dim ea As New System.ComponentModel.CancelEventArgs
        mobjEvents.DoBeforeRender(Me, ea)
        If ea.Cancel Then Exit Sub

        ea = Nothing

        Dim RenderRunTime As Long = mobjTimer.GetTimeInfo(lanlaFen.TimeInformation.TotalTimeInTicks)

        mobjRenderer.Render(Me, Nothing)

        mlngLastTotalRenderTime = mobjTimer.GetTimeInfo(lanlaFen.TimeInformation.TotalTimeInTicks) - RenderRunTime
        ' Incremental mean over mintTotalFramesRendered, the same scheme as the run-time average.
        mlngAverageTotalRenderTime += (mlngLastTotalRenderTime - mlngAverageTotalRenderTime) \ mintTotalFramesRendered

        mobjEvents.DoAfterRender(Me, New System.EventArgs)
    End Sub
    Public Function IsRunning() As Boolean
        Return mblnRunning = True
    End Function
    Public Function IsPaused() As Boolean
        Return mblnPaused = True
    End Function
    ''' <summary>
    ''' Only sets flags: Run stops after the current task when Immediatly is True and after the
    ''' current level otherwise, and IsRunning reports False at once either way.
    ''' </summary>
    Public Sub Halt(Optional ByVal Immediatly As Boolean = False)
        mblnImmediateStop = Immediatly
        mblnRunning = False
    End Sub
    Public Property RenderFramesPerSecond() As Long
        Get
            Return mintFPS
        End Get
        Set(ByVal Value As Long)
            mintFPS = Value
            If mintFPS < 1 Then mintFPS = 1
        End Set
    End Property
    Public Function GetActualRenderFramesPerSecond() As Long
        Return mintActualFPS
    End Function
    Public Sub SetNumberOfAverageFPSSeconds(ByVal Value As Integer)
        If Value < 1 Then Throw New ArgumentOutOfRangeException("Value", Value, "Value must be equal to or greater then 1.")
        ' ReDim gives Value + 1 slots, so 4 restores the starting five. Preserve keeps existing
        ' samples, and the index resets if the buffer shrinks below it.
        ReDim Preserve mintAverageFPS(Value)
        If mintAverageFPSIndex > mintAverageFPS.Length - 1 Then mintAverageFPSIndex = 0
    End Sub
    Public Function GetAverageRenderFramesPerSecond() As Long
        Dim Total As Long = 0
        For i = 0 To mintAverageFPS.Length - 1
            Total += mintAverageFPS(i)
        Next
        ' Divides by the buffer length, so unfilled slots count as zero: samples 30 and 28 in five
        ' slots give 58 \ 5 = 11.
        Return (Total \ mintAverageFPS.Length)
    End Function
    Public Function GetTotalFramesRendered() As Long
        Return mintTotalFramesRendered
    End Function

    Public ReadOnly Property Events() As Events
        Get
            Return mobjEvents
        End Get
    End Property
    Public ReadOnly Property TotalLoopCount() As Long
        Get
            Return mlngTotalLoopCount
        End Get
    End Property
    Public ReadOnly Property TotalTaskCount() As Integer
        Get
            Return mintTotalTaskCount
        End Get
    End Property
    Public ReadOnly Property TotalTaskCount(ByVal Priority As EngineTaskPriority) As Integer
        Get
            Return mobjTasks(Priority).Count
        End Get
    End Property
    Public ReadOnly Property TotalTaskCount(ByVal Priority As Integer) As Integer
        Get
            ' Same range check as the Integer overload of GetTasks.
            If Priority < EngineTaskPriority.Min Then Throw New ArgumentOutOfRangeException("Priority")
            If Priority > EngineTaskPriority.Max Then Throw New ArgumentOutOfRangeException("Priority")
            Return mobjTasks(Priority).Count
        End Get
    End Property
    Public Sub ResetTotalLoopCount()
        ' A handler can cancel the reset; the args carry the count as it was before.
        Dim ea As New ValueEventArgs(Of Long)(mlngTotalLoopCount)
        mobjEvents.DoResetTotalLoopCount(Me, ea)
        If ea.Cancel Then Exit Sub
        mlngTotalLoopCount = 0
    End Sub
    Public ReadOnly Property AverageTotalRunTime() As Long
        Get
            Return mlngAverageTotalRunTime
        End Get
    End Property
    Public ReadOnly Property LastTotalRunTime() As Long
        Get
            Return mlngLastTotalRunTime
        End Get
    End Property
    Public ReadOnly Property AverageTotalRenderTime() As Long
        Get
            Return mlngAverageTotalRenderTime
        End Get
    End Property
    Public ReadOnly Property LastTotalRenderTime() As Long
        Get
            Return mlngLastTotalRenderTime
        End Get
    End Property
    Public ReadOnly Property LastRenderTime() As Long
        Get
            Return mlngLastRenderTime
        End Get
    End Property
    Public Property Timer() As lanlaFen.ITimer
        Get
            Return mobjTimer
        End Get
        Set(ByVal Value As lanlaFen.ITimer)
            ' A canceled change raises TimerChangeCanceled and keeps the old timer; otherwise
            ' TimerChanged fires, and the engine's own handler refreshes mlngTimerFreq from it.
            Dim args As New ValueChangedEventArgs(Of lanlaFen.ITimer)(mobjTimer, Value)
            mobjEvents.DoBeforeTimerChange(Me, args)
            If args.Cancel Then
                mobjEvents.DoTimerChangeCanceled(Me, New System.EventArgs)
                Exit Property
            End If

            mobjTimer = Value
            mobjEvents.DoTimerChanged(Me, New ValueEventArgs(Of lanlaFen.ITimer)(Value))
        End Set
    End Property
    Public Property Renderer() As IRenderer
        Get
            Return mobjRenderer
        End Get
        Set(ByVal Value As IRenderer)
            ' Same cancel-then-notify sequence as the Timer setter, but no cached value depends on
            ' the renderer.
            Dim args As New ValueChangedEventArgs(Of IRenderer)(mobjRenderer, Value)
            mobjEvents.DoBeforeRendererChange(Me, args)
            If args.Cancel Then
                mobjEvents.DoRendererChangeCanceled(Me, New System.EventArgs)
                Exit Property
            End If

            mobjRenderer = Value
            mobjEvents.DoRendererChanged(Me, New ValueEventArgs(Of IRenderer)(Value))
        End Set
    End Property
    Public ReadOnly Property Disposed() As Boolean
        Get
            Return mblnDisposed
        End Get
    End Property
    ''' <summary>
    ''' Cleans up only on the first call. Tasks, renderer and timer are disposed only when
    ''' CallDispose is True, but the engine drops its references to all of them either way.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.mblnDisposed Then
            If disposing Then
                For i = EngineTaskPriority.CanExist To EngineTaskPriority.MustExecute
                    For x = 0 To mobjTasks(i).Count - 1
                        If mblnCallDispose AndAlso TypeOf mobjTasks(i)(x) Is IDisposable Then CType(mobjTasks(i)(x), IDisposable).Dispose()
                        mobjTasks(i)(x) = Nothing
                    Next
                Next i
                mobjTasks = Nothing
                mobjTasks = Nothing
                If Not mobjRenderer Is Nothing Then
                    If mblnCallDispose AndAlso TypeOf mobjRenderer Is IDisposable Then CType(mobjRenderer, IDisposable).Dispose()
                End If
                mobjRenderer = Nothing
                If Not mobjTimer Is Nothing Then
                    If mblnCallDispose AndAlso TypeOf mobjTimer Is IDisposable Then CType(mobjTimer, IDisposable).Dispose()
                End If
                mobjTimer = Nothing
                'cleanup any outstanding events
                mobjEvents = Nothing
            End If
        End If
        mblnDisposed = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Caches the new timer's Speed so Run and DoRender can turn seconds into timer ticks; a
    ''' Nothing timer gives 0.
    ''' </summary>
    Private Sub mobjEvents_TimerChanged(ByVal Sender As Object, ByVal e As ValueEventArgs(Of lanlaFen.ITimer)) Handles mobjEvents.TimerChanged
        If e.Value Is Nothing Then
            mlngTimerFreq = 0
        Else
            mlngTimerFreq = e.Value.GetTimeInfo(lanlaFen.TimeInformation.Speed)
        End If
    End Sub
End Class
