Imports Microsoft.DirectX.DirectInput
Imports NUnit.Framework

<TestFixture>
Public Class GamesTests

    ' Plays 001's game as its MainForm does; OnStartedUp runs at the first frame drawn after the
    ' StartUp task has removed itself. Should the game not stop by then, it is halted after 150
    ' frames.
    Private Function PlayUntilStartedUp(ByVal OnStartedUp As Action(Of PrireVel.PrireVel)) As PrireVel.PrireVel
        Dim objGame As New PrireVel.PrireVel()
        ' The handler runs after every frame, and OnStartedUp is called on each frame after
        ' StartUp is gone until something halts the game. The 150-frame check keeps a game that
        ' never gets there from running on.
        AddHandler objGame.Events.AfterRender, Sub(S, E)
                                                   If Not objGame.GetTasks().OfType(Of PrireVel.StartUp).Any() Then OnStartedUp(objGame)
                                                   If objGame.GetTotalFramesRendered > 150 Then objGame.Halt(True)
                                               End Sub
        objGame.PlayTheGame()
        Return objGame
    End Function

    <Test>
    Public Sub PlayStartsUpTheConsoleAndInputAndHidesTheConsole()
        ' The game is halted at the first frame after startup, so the state checked below is the
        ' state just after startup.
        Dim objGame As PrireVel.PrireVel = PlayUntilStartedUp(Sub(G) G.Halt(False))
        Try
            Assert.AreEqual(640, objGame.GameForm.ClientSize.Width)
            Assert.IsTrue(DirectCast(objGame.Renderer, PrireVel.DXRenderer).IsInitilized)
            ' After startup only these two tasks remain, in this order.
            Assert.AreEqual(New String() {"GetPlayerInput", "UpdatePhisics"}, _
                Array.ConvertAll(objGame.GetTasks(), Function(T) T.GetType.Name))
            Assert.AreEqual(New String() {"Completing startup ...", "Adding Engine Tasks ...", "Loading Game File ...", "Loading console commands ..."}, _
                objGame.Console.Entries.Cast(Of String).ToArray())
            Assert.IsFalse(objGame.Console.IsVisible)
            Assert.IsTrue(objGame.CommandManager.CommandExists("echo"))
        Finally
            objGame.Dispose()
        End Try
    End Sub

    <Test>
    Public Sub QuitCommandHaltsTheGame()
        Dim blnRunningAfterQuit As Boolean = True
        Dim objGame As PrireVel.PrireVel = PlayUntilStartedUp(Sub(G)
                                                                   ' The command is typed into the entry line.
                                                                   ' IsRunning is read in the same frame, so the quit
                                                                   ' must take effect at once.
                                                                   G.Console.PrintStringToEnTryLine("quit", True, False)
                                                                   blnRunningAfterQuit = G.IsRunning
                                                               End Sub)
        ' Disposing before the assert releases the game whether or not the assert fails.
        objGame.Dispose()
        Assert.IsFalse(blnRunningAfterQuit)
    End Sub

    <Test>
    Public Sub ConsoleInputTypesKeysIntoTheConsole()
        Dim objConsole As New xGameConsole.Console(New xGameConsole.CommandManager)
        Dim objInput As New Blockanoidz.ConsoleInput(objConsole)
        ' The third argument is shift, set for H and D1. The keys type "H", "i", " ", "!" and "x",
        ' and the BackSpace below removes the "x", which leaves "Hi !".
        For Each k As Key In New Key() {Key.H, Key.I, Key.Space, Key.D1, Key.X}
            objInput.SendKey(k, False, k = Key.H Or k = Key.D1)
        Next
        objInput.SendKey(Key.BackSpace)
        Assert.AreEqual("Hi !", objConsole.Entryline)
        objInput.SendKey(Key.Grave, False, True)
        Assert.AreEqual("Hi !~", objConsole.Entryline)
        ' Without shift, Grave shows the console.
        objInput.SendKey(Key.Grave)
        Assert.IsTrue(objConsole.IsVisible)
        ' Return moves the line into Entries with a "> " prefix and clears the entry line.
        objInput.SendKey(Key.Return)
        Assert.AreEqual("> Hi !~", objConsole.Entries(1))
        Assert.AreEqual("", objConsole.Entryline)
    End Sub

    <Test>
    Public Sub PlayersCollectionRaisesEventsAndHonoursCancel()
        Dim objPlayers As New PrireVel.PlayersCollection
        Dim objA As New PrireVel.Player, objB As New PrireVel.Player
        Dim strSeen As String = ""
        AddHandler objPlayers.AfterInsert, Sub(S, E) strSeen &= "insert " & E.Index & ";"
        AddHandler objPlayers.BeforeChange, Sub(S, E) strSeen &= "change " & E.Index & (E.OldValue Is objA) & ";"
        AddHandler objPlayers.BeforeRemove, Sub(S, E) E.Cancel = True
        ' The expected string holds one insert entry, so only one of Add and Insert raises
        ' AfterInsert.
        objPlayers.Add(objA)
        objPlayers.Insert(0, objB)
        ' After the insert the list is B, A, so index 1 held A, which the "True" in the expected
        ' string confirms. BeforeRemove cancels, so Remove returns False and the list ends as B,
        ' B.
        objPlayers(1) = objB
        Assert.IsFalse(objPlayers.Remove(objB))
        Assert.AreEqual("insert 0;change 1True;", strSeen)
        Assert.AreEqual(New PrireVel.Player() {objB, objB}, objPlayers.ToArray())
    End Sub

End Class
