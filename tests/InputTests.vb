Imports NUnit.Framework
Imports Microsoft.DirectX.DirectInput
Imports IxdaTra

<TestFixture>
Public Class InputTests

    ''' <summary>
    ''' An engine task that runs one step per tick; the last step repeats.
    ''' </summary>
    Private Class StepTask
        Inherits IxdaTra.Utility.BaseEngineTask
        ''' <summary>
        ''' Steps needs at least one action. With none, Steps.Count - 1 is -1 and the list indexer
        ''' throws.
        ''' </summary>
        Public ReadOnly Steps As New List(Of Action(Of Engine))
        Public Ticks As Integer
        Public Overrides Sub Execute(ByVal sender As Object, ByVal e As EngineTaskExecuteEventArgs)
            ' Math.Min clamps the index to the last step. With two steps, tick 0 runs step 0, and
            ' ticks 1, 2, 3 and on all run step 1.
            Steps(Math.Min(Ticks, Steps.Count - 1))(e.Engine)
            Ticks += 1
        End Sub
    End Class

    Private Class CountingRenderer
        Implements IRenderer
        Public Frames As Integer
        Public Sub Render(ByVal sender As Object, ByVal e As EventArgs) Implements IRenderer.Render
            Frames += 1
            ' The one-millisecond sleep gives each frame a measurable length, which the average
            ' render time assertion relies on.
            Threading.Thread.Sleep(1)
        End Sub
    End Class

    Private Class Disposable
        Implements IDisposable
        Public Disposed As Boolean
        Public Sub Dispose() Implements IDisposable.Dispose
            Disposed = True
        End Sub
    End Class

    ''' <summary>
    ''' Hands a window message to the application's message filters, as the message loop does.
    ''' </summary>
    Private Shared Sub Send(ByVal Msg As Integer, Optional ByVal WParam As Integer = 0)
        ' No window handle is given, and FilterMessage only offers the message to the registered
        ' message filters.
        Dim m As Message = Message.Create(IntPtr.Zero, Msg, New IntPtr(WParam), IntPtr.Zero)
        Application.FilterMessage(m)
    End Sub
    ''' <summary>
    ''' These are the standard Win32 numbers for WM_KEYDOWN, WM_KEYUP, WM_LBUTTONDOWN and
    ''' WM_LBUTTONUP. WParam carries the virtual key for the key messages.
    ''' </summary>
    Private Const KeyDown As Integer = &H100, KeyUp As Integer = &H101, LeftDown As Integer = &H201, LeftUp As Integer = &H202

    <Test>
    Public Sub EngineRunsTasksByPriorityUntilHaltAndPacesRendering()
        Dim engine As New Engine
        engine.Timer = New lanlaFen.Timer
        engine.RenderFramesPerSecond = 50
        Dim renderer As New CountingRenderer
        engine.Renderer = renderer
        Dim order As New List(Of String)
        Dim low As New StepTask, high As New StepTask
        Dim enabledEvents As Integer
        AddHandler low.AfterEnabledChange, Sub(s, e) enabledEvents += 1
        Dim started As Date = Now
        low.Steps.Add(Sub(en) order.Add("low"))
        ' Low's second step repeats on every pass and halts once 300 ms have passed since started,
        ' which ends Run.
        low.Steps.Add(Sub(en) If (Now - started).TotalMilliseconds > 300 Then en.Halt())
        high.Steps.Add(Sub(en) order.Add("high"))
        ' High sleeps 1 ms on each pass after its first, so each MustExecute pass lasts over a
        ' millisecond.
        high.Steps.Add(Sub(en) Threading.Thread.Sleep(1))
        engine.AddTask(low, EngineTaskPriority.Low)
        ' Low is added first, yet the MustExecute task runs first, as the order assertion shows.
        engine.AddTask(high, EngineTaskPriority.MustExecute)

        engine.Run()

        Assert.IsFalse(engine.IsRunning())
        CollectionAssert.AreEqual(New String() {"high", "low"}, order)
        ' 300 ms at 50 frames a second is at most 16 frames, however many loops ran.
        Assert.That(renderer.Frames, Iz.InRange(3, 17))
        ' More low ticks than frames shows that the loop runs more often than it renders, with
        ' rendering held to the 50-per-second rate.
        Assert.Greater(low.Ticks, renderer.Frames)
        Assert.Greater(low.LastEndTime, 0L)
        Assert.GreaterOrEqual(low.LastEndTime, low.LastStartTime)
        ' Adding and running a task does not change its Enabled, so the event is not raised.
        Assert.AreEqual(0, enabledEvents)
        ' Each task stays at the level it was added at.
        Assert.AreEqual(1, engine.TotalTaskCount(EngineTaskPriority.Low))
        Assert.AreEqual(1, engine.TotalTaskCount(EngineTaskPriority.MustExecute))
        ' Each frame and each high pass takes over a millisecond (10,000 ticks); the averages
        ' follow them.
        Assert.Greater(engine.AverageTotalRenderTime, 5000L)
        Assert.Greater(engine.AverageTotalRunTime, 1000L)

        ' A Run after Halt(True) still reaches the lower levels.
        high.Steps.Clear() : low.Steps.Clear()
        high.Steps.Add(Sub(en) en.Halt(True))
        low.Steps.Add(Sub(en) Exit Sub)
        ' High calls Halt(True) on its first call in this run, and low's step does nothing.
        engine.Run()
        Dim lowTicks As Integer = low.Ticks
        high.Steps(0) = Sub(en) Exit Sub
        low.Steps(0) = Sub(en) en.Halt()
        ' This run's first pass must reach low, which halts it. Low.Ticks rising by exactly 1
        ' shows the earlier Halt(True) did not keep this Run from the low level.
        engine.Run()
        Assert.AreEqual(lowTicks + 1, low.Ticks)

        ' A task that moves itself to another level leaves the next task at its old level its turn.
        Dim mover As New StepTask, follower As New StepTask
        ' The mover changes its own priority during Execute and halts. The follower, next at Low,
        ' must still run in the same pass.
        mover.Steps.Add(Sub(en)
                            mover.Priority = EngineTaskPriority.High
                            en.Halt()
                        End Sub)
        follower.Steps.Add(Sub(en) Exit Sub)
        low.Steps(0) = Sub(en) Exit Sub
        engine.AddTask(mover, EngineTaskPriority.Low)
        engine.AddTask(follower, EngineTaskPriority.Low)
        engine.Run()
        Assert.AreEqual(1, follower.Ticks)
        ' The mover is now counted at High.
        Assert.AreEqual(1, engine.TotalTaskCount(EngineTaskPriority.High))
    End Sub

    <Test>
    Public Sub PausedEngineKeepsPumpingWindowMessages()
        Dim engine As New Engine
        engine.Timer = New lanlaFen.Timer
        Dim task As New StepTask
        ' Tick 0 pauses the engine. Tick 1, reached only after a resume, halts it.
        task.Steps.Add(Sub(en) en.Pause())
        task.Steps.Add(Sub(en) en.Halt())
        engine.AddTask(task)
        ' Resumes through the message loop; the thread timer only ends a hung pause.
        Dim resumedByMessage As Boolean
        Using uiTimer As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler uiTimer.Tick, Sub(s, e)
                                         uiTimer.Stop()
                                         resumedByMessage = True
                                         ' Calling Run from the Tick handler resumes the paused
                                         ' engine. The handler can only fire if the paused Run
                                         ' keeps pumping window messages.
                                         engine.Run()
                                     End Sub
            uiTimer.Start()
            ' This timer fires once after 5 s to resume a pause that never ends, so the test fails
            ' on the flag instead of hanging.
            Using rescue As New Threading.Timer(Sub(o) engine.Run(), Nothing, 5000, Threading.Timeout.Infinite)
                engine.Run()
            End Using
        End Using
        Assert.IsTrue(resumedByMessage)
        Assert.AreEqual(2, task.Ticks)
    End Sub

    <Test>
    Public Sub KeyboardRaisesEachPressAndReleaseOnce()
        Using f As New Form, kb As New GameInput.Keyboard(f, False, True)
            Dim log As New List(Of String)
            AddHandler kb.KeyPressed, Sub(k) log.Add("pressed " & k.ToString())
            AddHandler kb.KeyReleased, Sub(k) log.Add("released " & k.ToString())
            AddHandler kb.KeysDown, Sub(ks) log.Add("down " & ks.Count)
            AddHandler kb.KeysUp, Sub(ks) log.Add("up " & ks.Count)
            Send(KeyDown, Keys.A)
            ' Three captures with the key still down must raise the press events once, not once
            ' per capture.
            kb.Capture() : kb.Capture() : kb.Capture()
            Send(KeyUp, Keys.A)
            kb.Capture() : kb.Capture() : kb.Capture()
            ' The single-key event comes before the set event of the same capture, and each set
            ' holds one key.
            CollectionAssert.AreEqual(New String() {"pressed A", "down 1", "released A", "up 1"}, log)
        End Using
    End Sub

    <Test>
    Public Sub InputManagerStartsAndStopsBoundActionsOnEdges()
        Using f As New Form
            Dim engine As New Engine
            engine.Timer = New lanlaFen.Timer
            ' The input manager is itself an engine task. Added at High, it reads input before the
            ' Low script in each pass, so it sees each message one pass after the script sends it.
            Dim input As New GameInput.InputManager(Of String)(f, engine)
            input.BindInput("jump", Key.Space)
            input.BindInput("fire", MouseOffset.Button1)
            Dim log As New List(Of String)
            AddHandler input.ActionStart, Sub(a) log.Add("start " & a)
            AddHandler input.ActionStop, Sub(a) log.Add("stop " & a)
            Dim script As New StepTask
            ' Space is held for two ticks; the left button, bound to nothing, is clicked meanwhile.
            script.Steps.Add(Sub(en) Send(KeyDown, Keys.Space))
            script.Steps.Add(Sub(en) Send(LeftDown))
            script.Steps.Add(Sub(en) Send(KeyUp, Keys.Space))
            script.Steps.Add(Sub(en) Send(LeftUp))
            script.Steps.Add(Sub(en) en.Halt())
            engine.AddTask(input, EngineTaskPriority.High)
            engine.AddTask(script, EngineTaskPriority.Low)

            engine.Run()
            ' The manager is disposed before the assertion. The log holds only the jump edges,
            ' because fire never fires.
            input.Dispose()

            CollectionAssert.AreEqual(New String() {"start jump", "stop jump"}, log)
        End Using
    End Sub

    <Test>
    Public Sub ActionManagerLoadsActionsAndFiresThemOnKeyChanges()
        Dim xml As String = "<actions><action><name>Jump</name><device>Keyboard</device><source>space</source></action>" &
            "<action><name>Fire</name><device>mouse</device><source>left</source></action></actions>"
        Using f As New Form, am As New GameInput.ActionManager(f),
              stream As New IO.MemoryStream(Text.Encoding.UTF8.GetBytes(xml))
            ' The device and source names in the XML mix their cases, and the logged device names
            ' come back in lower case.
            am.Load(stream, False, True)
            Dim log As New List(Of String)
            AddHandler am.ActionStart, Sub(a, d, v) log.Add("start " & a & " " & d & " " & v)
            AddHandler am.ActionStop, Sub(a, d) log.Add("stop " & a & " " & d)
            ' Each Capture sees one change: Space down, then left down, then both released
            ' together.
            Send(KeyDown, Keys.Space) : am.Capture()
            Send(LeftDown) : am.Capture()
            Send(KeyUp, Keys.Space) : Send(LeftUp) : am.Capture()
            ' 57 is DirectInput's code for Space, and 1 is the mouse value. Both stops come from
            ' the one final capture, in the order the actions are defined.
            CollectionAssert.AreEqual(New String() {"start Jump keyboard 57", "start Fire mouse 1", "stop Jump keyboard", "stop Fire mouse"}, log)
        End Using
    End Sub

    <Test>
    Public Sub GenericDictionaryRaisesEventsAndDisposesValuesOnClear()
        Dim d As New CommonBaseTypes.GenericDictionary(Of String, Disposable)
        Dim log As New List(Of String)
        ' Cancelling BeforeAdded for the key "vetoed" means that Add leaves no entry and raises no
        ' AfterAdded.
        AddHandler d.BeforeAdded, Sub(s, e) e.Cancel = (e.Key = "vetoed")
        AddHandler d.AfterAdded, Sub(s, e) log.Add("added " & e.Key)
        AddHandler d.AfterChange, Sub(s, e) log.Add("changed " & e.Key)
        AddHandler d.AfterRemove, Sub(s, e) log.Add("removed " & e.Key)
        Dim a As New Disposable, b As New Disposable, c As New Disposable
        d.Add("a", a)
        d.Add("vetoed", New Disposable)
        ' Setting a missing key through the indexer adds it and raises AfterAdded. Setting it
        ' again raises AfterChange.
        d("b") = b
        d("b") = c
        Assert.IsTrue(d.Remove("a"))
        ' A second Remove of the same key returns False and raises no event.
        Assert.IsFalse(d.Remove("a"))
        ' Clear raises no AfterRemove, yet it disposes the values it still holds. So c, the
        ' current value of "b", is disposed, while a, removed beforehand, is not.
        d.Clear()
        CollectionAssert.AreEqual(New String() {"added a", "added b", "changed b", "removed a"}, log)
        Assert.AreEqual(0, d.Count)
        Assert.IsFalse(a.Disposed)
        Assert.IsTrue(c.Disposed)
    End Sub

End Class
