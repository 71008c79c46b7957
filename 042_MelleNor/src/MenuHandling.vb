' This plugin reacts to menu input. After OnConnect it listens to the engine's menu stack. Each
' Click or KeyUp event is routed to a handler for that menu, chosen by the lower-cased, trimmed
' file name of the menu that raised it. The handlers push another menu, pop the top one, clear the
' stack, toggle the console or stop the engine.
Imports xFrippery

Public Class MenuHandling
    Inherits BasePlugin

    ''' <summary>
    ''' Set in OnConnect, so the Handles clauses below receive events only after connection. Dispose
    ''' sets it to Nothing, which detaches them.
    ''' </summary>
    Private WithEvents mobjStack As MenuStack

    Private Sub HandleOptionsMenuClick(ByVal Control As xFrippery.Control)

    End Sub

    Private Sub HandleMainMenuClick(ByVal Control As xFrippery.Control)

        ' Buttons are told apart by control name, so the names in the menu XML must match these
        ' cases.
        Select Case Control.Name
            Case "btnPlay"
                'Handled in mainmenu.vb
                Return

            Case "btnCredits"
                mobjEngine.Console.ToggleState()
                Return

            Case "btnOptions"

            Case "btnQuit"
                ShowMenu("QuitMenu.xml")

        End Select

    End Sub

    Private Sub HandleQuitMenuClick(ByVal Control As xFrippery.Control)
        Select Case Control.Name
            Case "btnYes"
                mobjEngine.StopRunning()

            Case "btnNo"
                ' Popping the quit menu brings back whatever menu lies beneath it on the stack.
                mobjEngine.MenuStack.Pop()
        End Select
    End Sub


    Private Sub HandleQuitMenuKeyUp(ByVal e As xFrippery.KeyEventArgs)
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Y
                mobjEngine.StopRunning()

            ' Escape acts like N and cancels the quit prompt.
            Case System.Windows.Forms.Keys.N, System.Windows.Forms.Keys.Escape
                mobjEngine.MenuStack.Pop()

        End Select
    End Sub

    Private Sub HandleMainMenuKeyUp(ByVal e As xFrippery.KeyEventArgs)
        Select Case e.KeyCode

            Case System.Windows.Forms.Keys.P
                PlayTheGame()

            Case System.Windows.Forms.Keys.C

            Case System.Windows.Forms.Keys.O

            Case System.Windows.Forms.Keys.Q
                ShowMenu("QuitMenu.xml")

        End Select
    End Sub


    Private Sub ShowMenu(ByVal Name As String, ByVal ControlName As String)
        Dim objMenu As Menu
        objMenu = mobjEngine.MenuStack.Push(Name, ControlName)
    End Sub

    Private Sub ShowMenu(ByVal Name As String)
        Dim objMenu As Menu
        objMenu = mobjEngine.MenuStack.Push(Name)
    End Sub

    Private Sub PlayTheGame()
        ' Emptying the stack removes every menu, so no menu is left to raise Click or KeyUp
        ' events.
        mobjEngine.MenuStack.Clear()
    End Sub

    Private Sub mobjStack_Click(ByVal Menu As Menu, ByVal Control As xFrippery.Control) Handles mobjStack.Click
        ' Example: a SourceFile of "Menus\MainMenu.xml " becomes "mainmenu.xml", which picks the
        ' main-menu handler. A menu loaded from any other file name is ignored.
        Select Case IO.Path.GetFileName(Menu.SourceFile).Trim.ToLower
            Case "mainmenu.xml"
                HandleMainMenuClick(Control)

            Case "quitmenu.xml"
                HandleQuitMenuClick(Control)

            Case "optionsmenu.xml"
                HandleOptionsMenuClick(Control)

        End Select
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        mobjStack = Nothing
    End Sub

    Private Sub mobjStack_KeyUp(ByVal Menu As Menu, ByVal e As xFrippery.KeyEventArgs) Handles mobjStack.KeyUp
        Select Case IO.Path.GetFileName(Menu.SourceFile).Trim.ToLower
            Case "mainmenu.xml"
                HandleMainMenuKeyUp(e)

            Case "quitmenu.xml"
                HandleQuitMenuKeyUp(e)

            Case "optionsmenu.xml"


        End Select
    End Sub

    Public Overrides Sub OnConnect(ByVal Engine As MelleNor.ZiderGameEngine)
        ' Checked before the base call, so a null engine never reaches the base class or the stack
        ' lookup below.
        If Engine Is Nothing Then Throw New ArgumentNullException("Engine")
        MyBase.OnConnect(Engine)
        mobjStack = mobjEngine.MenuStack
    End Sub
End Class
