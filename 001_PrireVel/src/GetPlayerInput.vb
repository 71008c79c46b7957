' Routes keyboard input for the game: while the game's console is visible, keys are polled
' directly through DirectInput and forwarded to a ConsoleInput object, otherwise the inherited
' input manager handles them and raises action events. Four keys are bound in the constructor, and
' releasing Escape halts the engine while releasing Grave toggles the console. The console path is
' throttled by an engine-time interval and remembers which keys are already held, so each press
' reaches the console once.
Imports Microsoft
Imports Microsoft.DirectX.DirectInput

Public Class GetPlayerInput
    Inherits GameInput.InputManager(Of Actions)

    Enum Actions As Integer
        Quit = 4
        MoveLeft = 5
        MoveRight = 6
        ToggleConsole = 7
    End Enum

    Private mintInterval As Long, mintLastTime As Long
    Private mobjCIT As ConsoleInput
    Private mobjGame As PrireVel

    ''' <summary>
    ''' While the console is visible the base Execute is skipped, so no bound action events fire
    ''' until the console is hidden.
    ''' </summary>
    Public Overrides Sub Execute(ByVal sender As Object, ByVal e As IxdaTra.EngineTaskExecuteEventArgs)
        'If the console is open then catch input here
        If mobjGame.Console.IsVisible Then
            GetConsoleInput()

            'If the console isn't open then treat input normally
        Else
            MyBase.Execute(sender, e)
        End If
    End Sub

    Private Sub GetConsoleInput()
        ' Static, so it survives between calls and remembers which keys were already down at the
        ' previous poll.
        Static kscheck(255) As Boolean
        Dim ks As DirectX.DirectInput.KeyboardState, timeNow As Long
        Dim blnAlt As Boolean, blnCtrl As Boolean, blnShift As Boolean
        Dim i As Integer, k As Microsoft.DirectX.DirectInput.Key

        ks = Nothing

        'Get the current time from the engine timer
        timeNow = mobjEngine.Timer.GetTimeInfo(lanlaFen.TimeInformation.EngineTimeMilliseconds)

        'Check to see if enough time has gone by
        If timeNow > (mintLastTime + mintInterval) Then
            'Update() must always be called
            MyBase.Update()

            ks = GetCurrentKeys()
            blnShift = False
            blnCtrl = False
            blnAlt = False
            ' Either Shift key counts.
            If ks(Key.LeftShift) Or ks(Key.RightShift) Then blnShift = True
            If ks(Key.LeftControl) Or ks(Key.RightControl) Then blnCtrl = True
            ' Either Alt key counts.
            If ks(Key.LeftAlt) Or ks(Key.RightAlt) Then blnAlt = True

            ' Edge detection: a key is sent only on the poll where it goes from up to down, and
            ' its flag is cleared once it is released, so holding a key does not repeat it.
            For i = 1 To 237
                k = CType(i, Key)

                'Key was down
                If ks(k) And (kscheck(i) = False) Then
                    mobjCIT.SendKey(k, blnCtrl, blnShift, blnAlt)
                    kscheck(i) = True

                    'Key was up
                ElseIf ks(k) = False Then
                    kscheck(i) = False
                End If
            Next

            'Update time information
            mintLastTime = timeNow
        End If

        ks = Nothing
    End Sub

    Public Overrides Sub Cleanup()
        MyBase.Cleanup()
        mobjGame = Nothing
        ' The base cleanup runs first, then the console input object is disposed and released.
        mobjCIT.Dispose()
        mobjCIT = Nothing
    End Sub

    Public Sub New(ByVal Game As PrireVel)
        MyBase.New(Game.GameForm, Game)
        mobjGame = Game

        mobjCIT = New ConsoleInput(mobjGame.Console)
        mintInterval = mobjGame.Timer.GetTimeInfo(lanlaFen.TimeInformation.TimerFrequency) \ 15 'Console update rate is 15ms

        'Bind keys
        BindInput(Actions.Quit, DirectX.DirectInput.Key.Escape)
        BindInput(Actions.MoveLeft, DirectX.DirectInput.Key.LeftArrow)
        BindInput(Actions.MoveRight, DirectX.DirectInput.Key.RightArrow)
        BindInput(Actions.ToggleConsole, DirectX.DirectInput.Key.Grave)
    End Sub

    Private Sub GetSideScrollingInput_ActionStart(ByVal Action As GetPlayerInput.Actions) Handles MyBase.ActionStart
        Select Case Action
            Case Actions.MoveLeft
            Case Actions.MoveRight
        End Select
    End Sub

    ''' <summary>
    ''' Actions are handled on release rather than on press: Escape halts the engine and Grave
    ''' toggles the console.
    ''' </summary>
    Private Sub GetSideScrollingInput_ActionStop(ByVal Action As GetPlayerInput.Actions) Handles MyBase.ActionStop
        Select Case Action
            Case Actions.Quit
                mobjEngine.Halt(False)
            Case Actions.ToggleConsole
                mobjGame.Console.ToggleState()
        End Select
    End Sub
End Class
