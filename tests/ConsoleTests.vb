Imports System.IO
Imports System.Windows.Forms
Imports NUnit.Framework
Imports xGameConsole

<TestFixture>
Public Class ConsoleTests

    ''' <summary>
    ''' Rebuilt for each test by StartConsole, so no variables, aliases or scripts carry over
    ''' between tests.
    ''' </summary>
    Private mobjConsole As xGameConsole.Console
    ''' <summary>
    ''' Every text that AfterPrint reports since the last Enter, in the order it was printed.
    ''' </summary>
    Private mobjPrinted As List(Of String)

    ' Joins a console, its command manager and every extender of xGameConsole.dll as 013's
    ' MainForm does, and records what AfterPrint shows.
    <SetUp>
    Public Sub StartConsole()
        mobjConsole = New xGameConsole.Console
        mobjPrinted = New List(Of String)
        AddHandler mobjConsole.AfterPrint, Sub(S, E) mobjPrinted.Add(E.Text)
        ' Set before the extender manager is built, because that manager is handed this command
        ' manager.
        mobjConsole.CommandManager = New CommandManager(mobjConsole)
        Dim objExtenders As New CommandExtenderManager(mobjConsole.CommandManager)
        ' Loads the extenders in the console's own assembly file and gives each of them the
        ' console through its BaseCommands reference.
        objExtenders.AddRange(CommandExtenderManager.LoadExtenderObjects(mobjConsole.GetType.Assembly.Location, Nothing, _
            Sub(E) DirectCast(E, GenericCommands.BaseCommands).ConsoleReference = mobjConsole), True)
        ' The tester's CustomCommands take the console directly in their constructor.
        objExtenders.Add(New xGameConsole_Tester.CustomCommands(mobjConsole), True)
    End Sub

    ' Types a line and Enter, as 013's Submit does, and gives back what it printed.
    Private Function Enter(ByVal Line As String) As String()
        ' Cleared first, so the lines returned are only the ones this entry caused.
        mobjPrinted.Clear()
        mobjConsole.Entryline = String.Empty
        mobjConsole.PrintStringToEnTryLine(Line, True, False)
        Return mobjPrinted.ToArray()
    End Function

    <Test>
    Public Sub EnteredCommandIsEchoedAndItsResultPrintedOnce()
        ' Each entered line is printed back after "> ", and its result is printed once after that.
        Assert.AreEqual(New String() {"> echo hi there", "hi there"}, Enter("echo hi there"))
        Assert.AreEqual(New String() {"> equals a a", "True"}, Enter("equals a a"))
        ' Entries(0) is the newest line, which is the result and not the echo.
        Assert.AreEqual("True", mobjConsole.Entries(0))
        Assert.AreEqual(New String() {"> nosuch", "Unknown command: nosuch"}, Enter("nosuch"))
        ' echo with no arguments still prints one empty line.
        Assert.AreEqual(New String() {"> echo", ""}, Enter("echo"))
        StringAssert.StartsWith("createvar failed", Enter("createvar")(1))
        ' /n or -n, first or last, leaves only the echo.
        Assert.AreEqual(New String() {"> getdir", Directory.GetCurrentDirectory()}, Enter("getdir"))
        Assert.AreEqual(New String() {"> getdir /n"}, Enter("getdir /n"))
        ' Creates i so that the addvar below has a variable to add to.
        Enter("createvar i 0")
        Assert.AreEqual(New String() {"> addvar i 1 -n"}, Enter("addvar i 1 -n"))
    End Sub

    <Test>
    Public Sub AliasRunsItsCommandWithStoredAndTypedArguments()
        ' With no aliases, the listing is a blank line, the header, a rule, another blank line and
        ' the count.
        Assert.AreEqual(New String() {"> alias", "", "Alias                    Command", "--------------------------------", "", "0 aliases."}, Enter("alias"))
        Enter("createalias greet echo hi")
        ' The typed argument follows the stored ones, so "greet bob" runs "echo hi bob".
        Assert.AreEqual(New String() {"> greet bob", "hi bob"}, Enter("greet bob"))
    End Sub

    <Test>
    Public Sub BracketedCommandsAndVariablesGiveTheirValues()
        Enter("createvar x 5")
        ' x becomes 7 without printing anything.
        Enter("addvar x 2 /n")
        ' Brackets run innermost first: getvar gives 7, equals gives True, and iftrue then runs
        ' echo. Last skips the echo of the typed line.
        Assert.AreEqual("yes", Enter("iftrue [ equals [ getvar x ] 7 ] then echo yes").Last())
        Assert.AreEqual("no", Enter("iffalse [ equals [ getvar x ] 5 ] then echo no").Last())
        ' The message is compared exactly as it is printed, spelling included.
        Assert.AreEqual("A varible with the name y does not exist!", Enter("setvar y 1").Last())
    End Sub

    <Test>
    Public Sub ScriptWithLoopRunsFullyTwice()
        ' The file name holds a space, so loadscript is expected to take the rest of its line as a
        ' single path.
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "console loop.txt")
        ' The outer loop echoes at its top, then runs an inner loop that is left at once.
        File.WriteAllText(strFile, "echo start" & vbLf & "createvar i 0 /n" & vbLf & "setvar i 0 /n" & vbLf & "beginloop" & vbLf & _
            "echo [ getvar i ]" & vbLf & "beginloop" & vbLf & "exitloop" & vbLf & "endloop" & vbLf & _
            "addvar i 1 /n" & vbLf & "iftrue [ equals [ getvar i ] 2 ] then exitloop" & vbLf & "endloop" & vbLf & "echo end")
        Enter("loadscript loop " & strFile)
        ' Trace: start is echoed and i is set to 0. The first pass echoes 0, leaves the inner loop
        ' at once and makes i 1. The second pass echoes 1, makes i 2 and leaves. Then end is
        ' echoed.
        Dim strRun() As String = {"start", "0", "1", "end"}
        Assert.AreEqual(strRun, Enter("executescript loop").Skip(1).ToArray())
        ' A second run gives the same lines because setvar puts i back to 0, and /n keeps
        ' createvar silent.
        Assert.AreEqual(strRun, Enter("executescript loop").Skip(1).ToArray())
        ' A script that runs another leaves no script executing once it ends.
        Dim strOuter As String = Path.Combine(Path.GetTempPath(), "console outer.txt")
        File.WriteAllText(strOuter, "executescript loop" & vbLf & "echo done")
        Enter("loadscript outer " & strOuter)
        ' Skip(1) drops the echo of executescript outer. The inner script's lines come first, then
        ' done.
        Assert.AreEqual(strRun.Concat({"done"}).ToArray(), Enter("executescript outer").Skip(1).ToArray())
        ' With no script running, exitloop prints nothing beyond its own echo.
        Assert.AreEqual(New String() {"> exitloop"}, Enter("exitloop"))
    End Sub

    <Test>
    Public Sub QuestionIsAnsweredByTheNextLine()
        ' getuserinput ends by printing its question.
        Assert.AreEqual("What is your name? ->", Enter("getuserinput").Last())
        ' The answer is neither echoed with "> " nor run as a command; only its text is printed.
        Assert.AreEqual(New String() {"Bob"}, Enter("Bob"))
        Assert.AreEqual("Bob", mobjConsole.LastResponceToQuestion)
        ' Once the question is answered, entered lines are treated as commands again.
        Assert.AreEqual("> echo x", Enter("echo x")(0))
    End Sub

    <Test>
    Public Sub LoggingAppendsEachCommandToTheFile()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "console_log.txt")
        Enter("setlogfile " & strFile)
        Enter("startloggingcommands /d")
        Enter("getdir /n")
        Enter("listvars")
        Enter("stoploggingcommands")
        Enter("echo unlogged")
        ' The log is expected to hold the start command itself and each later command as typed,
        ' with listvars keeping its trailing space, and nothing from stoploggingcommands onward.
        Assert.AreEqual(New String() {"startloggingcommands /d", "getdir /n", "listvars "}, File.ReadAllLines(strFile))
    End Sub

    <Test>
    Public Sub CommandsOfEveryExtenderAreGuardedFromRemoval()
        ' Both commands are expected to survive RemoveCommand.
        mobjConsole.CommandManager.RemoveCommand("echo")
        mobjConsole.CommandManager.RemoveCommand("getuserinput")
        Assert.IsTrue(mobjConsole.CommandManager.CommandExists("echo"))
        Assert.IsTrue(mobjConsole.CommandManager.CommandExists("getuserinput"))
    End Sub

    <Test>
    Public Sub ConsoleOpensAndClosesByItsSpeedWhileRendering()
        Dim intDrawn As Integer = 0
        ' Counts calls to the drawing method in place of real drawing.
        mobjConsole.RenderConsoleMethod = Sub() intDrawn += 1
        mobjConsole.MaxConsolePercentage = 60
        mobjConsole.ConsoleSpeed = 25
        mobjConsole.Render()
        ' A closed console draws nothing.
        Assert.AreEqual(0, intDrawn)
        mobjConsole.ToggleState()
        mobjConsole.Render() : mobjConsole.Render() : mobjConsole.Render()
        ' Three renders at speed 25 are expected to reach the 60 percent limit and leave the
        ' console Open.
        Assert.AreEqual(60.0F, mobjConsole.CurrentConsolePercentage)
        Assert.AreEqual(xGameConsole.Console.ConsoleState.Open, mobjConsole.State)
        mobjConsole.Hide()
        mobjConsole.Render() : mobjConsole.Render() : mobjConsole.Render()
        Assert.IsFalse(mobjConsole.IsVisible)
        ' Five draws in all: none before ToggleState and three while opening, so two come from the
        ' renders after Hide.
        Assert.AreEqual(5, intDrawn)
    End Sub

    ' 017's Main, with its shipped Script.txt: the drawing window opens, the loop runs until
    ' Escape is pressed in it, and the window closes.
    <Test>
    Public Sub ScriptingExampleDrawsUntilEscape()
        Dim objWrap As New ScriptingExample.GrafXWrap()
        Dim objBox As New CommandExtenderManager(objWrap.CommandManager())
        ' Loads the drawing commands from the example's own assembly; no callback is passed here,
        ' unlike StartConsole.
        objBox.AddRange(CommandExtenderManager.LoadExtenderObjects(GetType(ScriptingExample.GDIGraphics).Assembly.Location, Nothing, Nothing), True)
        objBox.Add(New GenericCommands.SimpleScripting(), True)
        objBox.Add(New GenericCommands.LogicCommands(), True)
        objBox.Add(New GenericCommands.VaribleCommands(), True)
        ' Commands are matched regardless of letter case.
        objWrap.CommandManager.CaseSensitivity = False
        Dim intPasses As Integer = 0
        Dim objSize As Drawing.Size
        ' Each "flip" counts as one pass of the script's loop, and the window size is noted on
        ' every pass.
        AddHandler objWrap.CommandManager.AfterCommandExecuted, _
            Sub(S, E)
                If E.Command <> "flip" Then Return
                intPasses += 1
                ' The drawing window is taken to be the last open form.
                Dim objWindow As Form = Application.OpenForms.Cast(Of Form)().Last()
                objSize = objWindow.Size
                ' Escape reaches the window as from the keyboard.
                If intPasses = 3 Then GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objWindow, New Object() {New KeyEventArgs(Keys.Escape)})
                ' A fallback so the script cannot run forever; the pass count is later checked to
                ' show it was never needed.
                If intPasses = 100 Then objWrap.CommandManager.Execute("exitloop")
            End Sub
        ' Script.txt is looked up relative to the current directory.
        objWrap.Execute("loadscript testapp Script.txt")
        objWrap.Execute("executescript testapp")
        Assert.AreEqual(New Drawing.Size(640, 480), objSize)
        Assert.Less(intPasses, 100)
        ' Closing on Escape leaves no form open once executescript returns.
        Assert.AreEqual(0, Application.OpenForms.Count)
        objBox.Dispose()
    End Sub

End Class
