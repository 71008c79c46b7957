Imports NUnit.Framework

<TestFixture>
Public Class CoreEngineTests

    ' A component that notes each Execute in a shared log and stops the engine on its Nth run.
    Private Class Recorder
        Implements xCoreEngine.IGameComponent
        ''' <summary>
        ''' Log is shared by all recorders in a test, so it shows the order they ran in. A StopAfter
        ''' of 0 never stops the engine, because Runs is at least 1 when it is compared.
        ''' </summary>
        Public Name As String, Log As List(Of String), StopAfter As Integer, Runs As Integer
        ''' <summary>
        ''' The engine's GameTime, noted at each run.
        ''' </summary>
        Public Times As New List(Of Long)
        ''' <summary>
        ''' Set by OnConnect. Execute reads GameTime and calls StopRunning through it, so it relies
        ''' on OnConnect having run first.
        ''' </summary>
        Private mobjEngine As xCoreEngine.xCoreEngine
        Public Property Enabled As Boolean = True Implements xCoreEngine.IGameComponent.Enabled
        Public ReadOnly Property IsConnected As Boolean Implements xCoreEngine.IGameComponent.IsConnected
            Get
                Return mobjEngine IsNot Nothing
            End Get
        End Property
        Public Sub OnConnect(Engine As xCoreEngine.xCoreEngine) Implements xCoreEngine.IGameComponent.OnConnect
            mobjEngine = Engine
        End Sub
        Public Sub OnDisconnect() Implements xCoreEngine.IGameComponent.OnDisconnect
            mobjEngine = Nothing
        End Sub
        Public Sub Execute() Implements xCoreEngine.IGameComponent.Execute
            Runs += 1
            Log.Add(Name)
            Times.Add(mobjEngine.GameTime)
            ' The pause lets GameTime advance between runs, which the Times comparison in the
            ' first test needs.
            Threading.Thread.Sleep(2)
            ' Checked after the increment, so a StopAfter of 3 stops the engine on the third run.
            If Runs = StopAfter Then mobjEngine.StopRunning()
        End Sub
    End Class

    ''' <summary>
    ''' Adds nothing to BaseCommands, so the test sees only what the engine fills in.
    ''' </summary>
    Private Class EngineCommands
        Inherits xCoreEngine.BaseCommands
    End Class

    <Test>
    Public Sub RunExecutesEnabledComponentsInOrderUntilStopped()
        Dim objLog As New List(Of String)
        Using objEngine As New xCoreEngine.xCoreEngine
            Dim objA As New Recorder With {.Name = "a", .Log = objLog}
            Dim objB As New Recorder With {.Name = "b", .Log = objLog, .Enabled = False}
            Dim objC As New Recorder With {.Name = "c", .Log = objLog, .StopAfter = 3}
            objEngine.Components.AddRange(New xCoreEngine.IGameComponent() {objA, objB, objC})
            objEngine.Run()
            ' b is disabled and c stops the engine on its third run, which gives three passes of a
            ' followed by c.
            Assert.AreEqual("a c a c a c", String.Join(" ", objLog))
            Assert.IsFalse(objEngine.Running)
            ' c's third run is later in GameTime than a's first.
            Assert.Greater(objC.Times(2), objA.Times(0))

            objLog.Clear()
            ' After the swap the order is c, b, a; removing c then leaves b, a.
            objEngine.Components.Swap(0, 2)
            objEngine.Components.Remove(objC)
            objB.Enabled = True
            objB.StopAfter = 1
            objEngine.Run()
            ' b stops the engine on its first run, and a does not run after it in that pass.
            Assert.AreEqual("b", String.Join(" ", objLog))
        End Using

        ' Slots set to Nothing are dropped while running, and the component after each still runs.
        objLog.Clear()
        Using objEngine As New xCoreEngine.xCoreEngine
            Dim objD As New Recorder With {.Name = "d", .Log = objLog, .StopAfter = 2}
            objEngine.Components.AddRange(New xCoreEngine.IGameComponent() {New Recorder With {.Name = "a", .Log = objLog}, New Recorder, objD, New Recorder})
            objEngine.Components(1) = Nothing
            objEngine.Components(3) = Nothing
            ' d stops the engine on its second run, so the log holds two passes of a then d.
            objEngine.Run()
            Assert.AreEqual("a d a d", String.Join(" ", objLog))
        End Using
    End Sub

    <Test>
    Public Sub PauseAndRunningChangesCanBeCancelled()
        Using objEngine As New xCoreEngine.xCoreEngine
            Dim objLog As New List(Of String)
            objEngine.Components.Add(New Recorder With {.Name = "a", .Log = objLog, .StopAfter = 1})
            ' Cancel is ByRef; setting it whenever NewValue is True refuses every change to
            ' paused.
            AddHandler objEngine.BeforePauseChange, Sub(ByRef Cancel As Boolean, OldValue As Boolean, NewValue As Boolean) Cancel = NewValue
            ' Refuses every change to not running, so StopRunning leaves Running at True, while
            ' setting Running to True is let through.
            AddHandler objEngine.BeforeRunningChange, Sub(ByRef Cancel As Boolean, OldValue As Boolean, NewValue As Boolean) Cancel = Not NewValue
            objEngine.Paused = True
            Assert.IsFalse(objEngine.Paused)
            objEngine.Paused = False
            objEngine.Running = True
            objEngine.StopRunning()
            Assert.IsTrue(objEngine.Running)
        End Using
    End Sub

    <Test>
    Public Sub ExtendersAddedToTheEngineGetIt()
        Using objEngine As New xCoreEngine.GameEngine
            Dim objCommands As New EngineCommands
            ' GenericCommands supplies the echo command used below.
            objEngine.ConsoleExtentionsManager.Add(New xGameConsole.GenericCommands.GenericCommands(objEngine.Console), True)
            ' Adding the extender is expected to give it both the engine and the engine's console.
            objEngine.ConsoleExtentionsManager.Add(objCommands, True)
            Assert.AreSame(objEngine, objCommands.Engine)
            Assert.AreSame(objEngine.Console, objCommands.ConsoleReference)
            objEngine.Console.PrintStringToEnTryLine("echo ok", True, False)
            Assert.AreEqual("ok", objEngine.Console.Entries(0))
        End Using
    End Sub

    <Test>
    Public Sub VaribleNamesAreUniqueAcrossTypesAndAddsCanBeCancelled()
        Dim objList As New xCoreEngine.VaribleList(Of String)
        Assert.IsTrue(objList.Add("speed", 2.5F))
        ' The same name with a value of another type is refused.
        Assert.IsFalse(objList.Add("speed", "fast"))
        Dim sngSpeed As Single
        Assert.IsTrue(objList.GetValue("speed", sngSpeed))
        Assert.AreEqual(2.5F, sngSpeed)
        ' Cancels only the name "lives"; other adds go ahead.
        AddHandler objList.BeforeAdd, Sub(ByRef Cancel As Boolean, Name As String, Value As Object) Cancel = (Name = "lives")
        Assert.IsFalse(objList.Add("lives", 3))
        Assert.IsFalse(objList.VaribleExists("lives"))
        Assert.IsTrue(objList.Remove("speed"))
        ' Once removed, the name can be reused for a value of another type.
        Assert.IsTrue(objList.Add("speed", "fast"))
        ' A name held under another type is not found as an Integer, nor set as a colour.
        Dim intSpeed As Integer
        Assert.IsFalse(objList.GetValue("speed", intSpeed))
        Assert.IsFalse(objList.SetValue("speed", Drawing.Color.Red))
    End Sub

    ' 021's example as the 008 host runs it: the window opens, and closing it stops the engine so
    ' that Run returns and the window is gone.
    <Test>
    Public Sub CoreEngineExampleRunsUntilItsWindowIsClosed()
        Dim strTitle As String = Nothing
        ' A Forms timer ticks on the message loop that Run enters, so it fires while Run is
        ' blocked.
        Dim objTimer As New Timer With {.Interval = 200}
        AddHandler objTimer.Tick, _
            Sub()
                ' Stopped at once, so it acts on a single tick only.
                objTimer.Stop()
                Dim objWindow As Form = Application.OpenForms.Cast(Of Form)().Last()
                strTitle = objWindow.Text
                objWindow.Close()
            End Sub
        objTimer.Start()
        Dim objExample As DXTTesterExt.IExample = New xCoreEngine_Example.Example1
        ' Returns only after the window has been closed and the engine has stopped.
        objExample.Run()
        objTimer.Dispose()
        Assert.AreEqual("xCoreEngine Example 1", strTitle)
        Assert.AreEqual(0, Application.OpenForms.Count)
    End Sub

End Class
