' Turns key-up events from the base class's mobjControl into edits of an xGameConsole.Console:
' printable keys append a character to the entry line, Back deletes one character, Enter submits
' the line and ToggleKey shows or hides the console. The constructor takes the console from the
' engine, HandleKeyUp passes a key to SendKey only while the handler is connected and the control
' has focus, and SendKey does the mapping. Characters come from a fixed US-style table keyed on
' Keys codes and the Shift flag, whatever keyboard layout is active. Ctrl and Alt reach SendKey
' but are not read, and unlisted keys are ignored. Dispose runs the base cleanup and then drops
' the console.
Imports System.Windows.Forms

''' <summary>
''' Handles user input for the game console.
''' </summary>
Public Class ConsoleInputHandler
    Inherits GetStandardInput

#Region "Properties"
    ''' <remarks>The console object to handle input for.</remarks>
    Public ConsoleReference As xGameConsole.Console

    ''' <summary>
    ''' Defaults to the key that types backquote and tilde. Pressed without Shift it toggles the
    ''' console; with Shift it prints "~" instead, whatever key ToggleKey has been set to.
    ''' </summary>
    Public ToggleKey As System.Windows.Forms.Keys = Keys.Oemtilde
#End Region

#Region "Methods"
    ''' <summary>
    ''' Sends a key code to the console.
    ''' </summary>
    Public Sub SendKey(ByVal Key As System.Windows.Forms.Keys, Optional ByVal Ctrl As Boolean = False, _
                       Optional ByVal Shift As Boolean = False, Optional ByVal Alt As Boolean = False)

        ' Dispose sets ConsoleReference to Nothing, so after disposal, or when the engine had no
        ' console, every key is dropped here.
        If ConsoleReference Is Nothing Then Return

        With Key
            ' Branches are tested top to bottom and the first match wins. Back is checked before
            ' ToggleKey, so ToggleKey = Keys.Back still deletes, while ToggleKey = Keys.A toggles
            ' instead of typing "a".
            If .Equals(Keys.Back) Then
                Me.ConsoleReference.Backspace(1)
            ElseIf .Equals(ToggleKey) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("~", False, False)
                Else
                    Me.ConsoleReference.ToggleState()
                End If
            ' Keys.Enter and Keys.Return share one value, so this matches the single Enter key;
            ' every submit passes True to ProcessEntryLine.
            ElseIf .Equals(Keys.Enter) Or .Equals(Keys.Return) Then
                Me.ConsoleReference.ProcessEntryLine(True)
            ElseIf .Equals(Keys.Space) Then
                Me.ConsoleReference.PrintStringToEnTryLine(Space(1), False, False)
            ' OemPipe is the backslash key on US keyboards, so Shift gives "|" and no Shift gives
            ' "\"; the Oem branches below follow the same shifted and unshifted pattern.
            ElseIf .Equals(Keys.OemPipe) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("|", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("\", False, False)
                End If
            ElseIf .Equals(Keys.OemQuestion) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("?", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("/", False, False)
                End If
            ElseIf .Equals(Keys.Oemcomma) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("<", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine(",", False, False)
                End If
            ElseIf .Equals(Keys.OemPeriod) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine(">", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine(".", False, False)
                End If
            ElseIf .Equals(Keys.OemMinus) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("_", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("-", False, False)
                End If
            ElseIf .Equals(Keys.Oemplus) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("+", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("=", False, False)
                End If
            ' Top-row digits map Shift to the symbols printed on US keys: Shift+D1 gives "!", and
            ' D1 alone gives "1".
            ElseIf .Equals(Keys.D0) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine(")", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("0", False, False)
                End If
            ElseIf .Equals(Keys.D1) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("!", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("1", False, False)
                End If
            ElseIf .Equals(Keys.D2) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("@", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("2", False, False)
                End If
            ElseIf .Equals(Keys.D3) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("#", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("3", False, False)
                End If
            ElseIf .Equals(Keys.D4) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("$", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("4", False, False)
                End If
            ElseIf .Equals(Keys.D5) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("%", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("5", False, False)
                End If
            ElseIf .Equals(Keys.D6) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("^", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("6", False, False)
                End If
            ElseIf .Equals(Keys.D7) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("&", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("7", False, False)
                End If
            ElseIf .Equals(Keys.D8) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("*", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("8", False, False)
                End If
            ElseIf .Equals(Keys.D9) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("(", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("9", False, False)
                End If
            ElseIf .Equals(Keys.NumPad0) OrElse .Equals(Keys.NumPad1) OrElse .Equals(Keys.NumPad2) OrElse .Equals(Keys.NumPad3) _
                OrElse .Equals(Keys.NumPad4) OrElse .Equals(Keys.NumPad5) OrElse .Equals(Keys.NumPad6) OrElse .Equals(Keys.NumPad7) _
                OrElse .Equals(Keys.NumPad8) OrElse .Equals(Keys.NumPad9) Then
                ' NumPad0 to NumPad9 are consecutive codes, so the offset is the digit: NumPad7
                ' minus NumPad0 is 7, printed as "7". Shift is ignored here.
                Me.ConsoleReference.PrintStringToEnTryLine((CInt(Key) - CInt(Keys.NumPad0)).ToString, False, False)
            ElseIf .Equals(Keys.OemOpenBrackets) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("{", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("[", False, False)
                End If
            ' Both OrElse operands test OemCloseBrackets, so this branch matches that one key
            ' only; the quotes branch below does the same with OemQuotes.
            ElseIf .Equals(Keys.OemCloseBrackets) OrElse .Equals(Keys.OemCloseBrackets) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine("}", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("]", False, False)
                End If
            ElseIf .Equals(Keys.OemSemicolon) Then
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine(":", False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine(";", False, False)
                End If
            ElseIf .Equals(Keys.OemQuotes) OrElse .Equals(Keys.OemQuotes) Then
                If Shift Then
                    ' ControlChars.Quote is the double-quote character, so Shift on the quote key
                    ' prints it.
                    Me.ConsoleReference.PrintStringToEnTryLine(ControlChars.Quote, False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine("'", False, False)
                End If
            ElseIf .Equals(Keys.A) OrElse .Equals(Keys.B) OrElse .Equals(Keys.C) OrElse .Equals(Keys.D) OrElse .Equals(Keys.E) _
                OrElse .Equals(Keys.F) OrElse .Equals(Keys.G) OrElse .Equals(Keys.H) OrElse .Equals(Keys.I) OrElse .Equals(Keys.J) _
                OrElse .Equals(Keys.K) OrElse .Equals(Keys.L) OrElse .Equals(Keys.M) OrElse .Equals(Keys.N) OrElse .Equals(Keys.O) _
                OrElse .Equals(Keys.P) OrElse .Equals(Keys.Q) OrElse .Equals(Keys.R) OrElse .Equals(Keys.S) OrElse .Equals(Keys.T) _
                OrElse .Equals(Keys.U) OrElse .Equals(Keys.V) OrElse .Equals(Keys.W) OrElse .Equals(Keys.X) OrElse .Equals(Keys.Y) _
                OrElse .Equals(Keys.Z) Then
                ' Key.ToString gives the enum name, a single capital for A to Z, and ToUpper or
                ' ToLower sets the case: Keys.Q gives "Q" with Shift and "q" without. Caps Lock is
                ' not consulted.
                If Shift Then
                    Me.ConsoleReference.PrintStringToEnTryLine(Key.ToString.ToUpper, False, False)
                Else
                    Me.ConsoleReference.PrintStringToEnTryLine(Key.ToString.ToLower, False, False)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Base cleanup runs first. The console reference is then cleared, which makes any later
    ''' SendKey return at its first check.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        ConsoleReference = Nothing
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' If this component is conected then we send the keycode and modifiers to the console.
    ''' </summary>
    Private Sub HandleKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjControl.KeyUp
        ' Typing happens on KeyUp, so a held key produces one character on release instead of
        ' repeating. Keys released while another control has focus are dropped.
        If IsConnected AndAlso mobjControl.Focused Then
            SendKey(e.KeyCode, e.Control, e.Shift, e.Alt)
        End If
    End Sub
#End Region

#Region "Initilizers"
    ''' <summary>
    ''' Creates a new handler with a custom toggle key.
    ''' </summary>
    Public Sub New(ByVal Engine As ZiderGameEngine, ByVal ToggleKey As Windows.Forms.Keys)
        ' Chaining to the one-argument constructor runs the null check and the console lookup
        ' before the default ToggleKey is replaced.
        Me.New(Engine)
        Me.ToggleKey = ToggleKey
    End Sub

    ''' <summary>
    ''' Creates a new handler with an empy console reference and the toggle key set to OemTilde.
    ''' </summary>
    Public Sub New(ByVal Engine As ZiderGameEngine)
        MyBase.New()
        ' A null engine raises NullParameterException with a message built from resource strings,
        ' with the parameter name put in place of the StringReplacer text.
        If Engine Is Nothing Then
            Dim strMsg As String = My.Resources.ParameterWasNull
            strMsg &= " " & My.Resources.TheParameterNameWas.Replace(My.Resources.StringReplacer, "Engine")
            Throw New NullParameterException(strMsg)
        End If

        ' The console is captured once here; ConsoleReference is a public field and can be
        ' reassigned afterwards.
        ConsoleReference = Engine.Console
    End Sub
#End Region

End Class
