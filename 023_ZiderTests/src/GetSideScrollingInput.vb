' Maps keyboard keys to side-scrolling game actions, and sends raw keystrokes to the engine
' console while the console is visible. The key bindings are made in the constructor. On each
' tick, Execute either runs the base action processing or calls GetConsoleInput, which limits how
' often it polls and forwards each newly pressed key with its modifier flags. Releasing Quit halts
' the engine, and releasing the console key opens the console when that is allowed.
Imports Microsoft.DirectX.DirectInput

Public Class GetSideScrollingInput
  Inherits GameInput.InputManager(Of GetSideScrollingInput.Actions)

#Region "Enums"
  Public Enum Actions
    Jump
    Kick
    Fire
    Duck
    Quit
    MoveLeft
    MoveRight
    ToggleConsole
  End Enum
#End Region

#Region "Private Members"
  Private mobjZEngine As MelleNor.ZiderGameEngine

  Private mblnConsoleAvailible As Boolean = False
  Private mintInterval As Long
  Private mintLastTime As Long
  Private mobjCIT As ConsoleInput
#End Region

#Region "Public Functions and Subs"
  ''' <summary>
  ''' While the console is shown, base action processing is skipped, so game bindings such as Quit
  ''' do not fire.
  ''' </summary>
  Public Overrides Sub Execute(ByVal sender As Object, ByVal e As IxdaTra.EngineTaskExecuteEventArgs)
    If Me.mobjZEngine.Console.IsVisible = True Then
      Me.GetConsoleInput()
    Else
      MyBase.Execute(sender, e)
    End If
  End Sub

  Private Sub GetConsoleInput()
    ' This static array keeps its values across calls. It records which keys were down at the last
    ' poll, so a held key is forwarded once rather than on every poll.
    Static blnLastState(255) As Boolean
    Dim objCurrentKeys As KeyboardState = Nothing
    Dim blnShift As Boolean
    Dim lngTimeNow As Long
    Dim blnCtrl As Boolean
    Dim blnAlt As Boolean
    Dim intLCV As Integer
    Dim objcurKey As Key

    lngTimeNow = Me.mobjEngine.Timer.GetTimeInfo(LanlaFen.TimeInformation.NowTicks)

    ' Polling happens at most once per mintInterval ticks, and mintLastTime advances only when a
    ' poll runs.
    If lngTimeNow > (Me.mintLastTime + Me.mintInterval) Then
      MyBase.Update()
      objCurrentKeys = MyBase.GetCurrentKeys()
      blnShift = False
      blnCtrl = False
      blnAlt = False

      ' A modifier counts as down if either its left or right key is down. The flags go with every
      ' key forwarded in this poll, including the modifier keys themselves.
      If objCurrentKeys(Key.LeftShift) Or objCurrentKeys(Key.RightShift) Then blnShift = True
      If objCurrentKeys(Key.LeftControl) Or objCurrentKeys(Key.RightControl) Then blnCtrl = True
      If objCurrentKeys(Key.LeftAlt) Or objCurrentKeys(Key.RightAlt) Then blnAlt = True

      For intLCV = 1 To Key.MediaSelect
        objcurKey = CType(intLCV, Key)

        ' A key is forwarded only when it goes from up to down. Releasing it clears its flag, so
        ' the next press is sent again.
        If objCurrentKeys(objcurKey) = True And blnLastState(objcurKey) = False Then
          Me.mobjCIT.SendKey(objcurKey, blnCtrl, blnShift, blnAlt)
          blnLastState(objcurKey) = True
        ElseIf objCurrentKeys(objcurKey) = False Then
          blnLastState(objcurKey) = False
        End If
      Next intLCV

      Me.mintLastTime = lngTimeNow
    End If

    objCurrentKeys = Nothing
  End Sub 'GetConsoleInput()
#End Region

#Region "Overrides"
  Public Overrides Sub Cleanup()
    MyBase.Cleanup()
    Me.mobjZEngine = Nothing

    Me.mobjCIT.Dispose()
    Me.mobjCIT = Nothing
  End Sub

  Sub New(ByVal Target As System.Windows.Forms.Control, ByVal Engine As MelleNor.ZiderGameEngine, ByVal ConsoleAvailible As Boolean)
    MyBase.New(Target, Engine)

    Me.mobjZEngine = Engine
    Me.mblnConsoleAvailible = ConsoleAvailible
    Me.mobjCIT = New ConsoleInput(Me.mobjZEngine.Console)
    ' Integer division gives 15 console polls per engine interval. For example, an interval of
    ' 1500 ticks gives 100 ticks between polls.
    Me.mintInterval = ((CType(Me.mobjZEngine, IxdaTra.Engine)).Timer.Gettimeinfo(LanlaFen.TimeInformation.IntervalTicks) \ 15)

    Me.BindInput(Actions.Jump, Key.UpArrow)
    Me.BindInput(Actions.Fire, Key.Space)
    Me.BindInput(Actions.Kick, Key.K)
    Me.BindInput(Actions.Quit, Key.Escape)
    Me.BindInput(Actions.Duck, Key.DownArrow)
    Me.BindInput(Actions.MoveLeft, Key.LeftArrow)
    Me.BindInput(Actions.MoveRight, Key.RightArrow)
    Me.BindInput(Actions.ToggleConsole, Key.Grave)

  End Sub
#End Region

  Private Sub GetSideScrollingInput_ActionStart(ByVal Action As GetSideScrollingInput.Actions) Handles Me.ActionStart

  End Sub

  ''' <summary>
  ''' Actions are handled on key release. The console key opens the console only if the constructor
  ''' allowed it, and hiding the console is not handled here.
  ''' </summary>
  Private Sub GetSideScrollingInput_ActionStop(ByVal Action As GetSideScrollingInput.Actions) Handles Me.ActionStop

    Select Case Action
      Case Actions.Quit
        Me.mobjEngine.Halt(False)

      Case Actions.ToggleConsole
        If Me.mblnConsoleAvailible = True Then
          Me.mobjZEngine.Console.Show()
        End If
    End Select
  End Sub

End Class
