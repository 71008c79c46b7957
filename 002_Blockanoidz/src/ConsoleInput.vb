' Turns DirectInput key presses into edits on an xGameConsole.Console entry line, using a fixed
' US-style keyboard layout. SendKey is the single entry point: a key plus its Shift state becomes
' a one-character string printed to the entry line, or a backspace, console toggle or entry-line
' submit call. The console reference can be supplied through the constructor or assigned later to
' the public field. SendKey does nothing while it is Nothing, and Dispose clears it, so calls
' after disposal are silently ignored.
Imports xGameConsole
Imports Microsoft.DirectX.DirectInput

Public Class ConsoleInput
Implements IDisposable
    ''' <summary>
    ''' Target of every action in SendKey; assigning Nothing turns SendKey into a no-op rather than
    ''' causing an error.
    ''' </summary>
    Public ConsoleReference As xGameConsole.Console
    ''' <summary>
    ''' Used as a Case value, so reassigning it takes effect on the next SendKey call. Cases are
    ''' tested in order: if this were set to Key.Backspace, the Backspace case would still win,
    ''' while setting it to Key.Space would make Space toggle the console instead of typing.
    ''' </summary>
    Public ToggleKey As Key = Key.Grave
    ''' <summary>
    ''' Guards Dispose so that cleanup runs only on the first call.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Each call handles one key and produces at most one console action. Only Shift affects the
    ''' result.
    ''' </summary>
    Public Sub SendKey(ByVal Key As Key, Optional ByVal Ctrl As Boolean = False, Optional ByVal Shift As Boolean = False, Optional ByVal Alt As Boolean = False)
        ' Checked before the Select so that no case can dereference a missing console.
        If ConsoleReference Is Nothing = True Then Return
        Select Case Key
            Case Key.Backspace
                ConsoleReference.Backspace(1)
            ' With Shift held this types a tilde whatever ToggleKey is set to, so the default
            ' Grave key gives a shifted "~" and an unshifted toggle.
            Case ToggleKey
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("~", False, False)
                Else
                    ConsoleReference.ToggleState()
                End If
            ' Both Enter keys submit the current entry line. The True argument is passed in both
            ' cases.
            Case Key.Return, Key.NumPadEnter
                ConsoleReference.ProcessEntryLine(True)
            Case Key.Space
                ConsoleReference.PrintStringToEnTryLine(" ", False, False)
            Case Key.Backslash
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("|", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("\", False, False)
                End If
            Case Key.Slash
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("?", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("/", False, False)
                End If
            Case Key.Comma
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("<", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine(",", False, False)
                End If
            Case Key.Period
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine(">", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine(".", False, False)
                End If
            Case Key.Minus
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("_", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("-", False, False)
                End If
            Case Key.Equals
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("+", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("=", False, False)
                End If
            ' Shifted top-row digits give US-layout symbols, for example Shift+D2 gives "@",
            ' regardless of the system keyboard layout.
            Case Key.D0
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine(")", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("0", False, False)
                End If
            Case Key.D1
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("!", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("1", False, False)
                End If
            Case Key.D2
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("@", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("2", False, False)
                End If
            Case Key.D3
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("#", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("3", False, False)
                End If
            Case Key.D4
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("$", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("4", False, False)
                End If
            Case Key.D5
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("%", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("5", False, False)
                End If
            Case Key.D6
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("^", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("6", False, False)
                End If
            Case Key.D7
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("&", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("7", False, False)
                End If
            Case Key.D8
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("*", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("8", False, False)
                End If
            Case Key.D9
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("(", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("9", False, False)
                End If
            ' Numeric keypad keys ignore Shift and always type their digit or operator.
            Case Key.NumPad0
                ConsoleReference.PrintStringToEnTryLine("0", False, False)
            Case Key.NumPad1
                ConsoleReference.PrintStringToEnTryLine("1", False, False)
            Case Key.NumPad2
                ConsoleReference.PrintStringToEnTryLine("2", False, False)
            Case Key.NumPad3
                ConsoleReference.PrintStringToEnTryLine("3", False, False)
            Case Key.NumPad4
                ConsoleReference.PrintStringToEnTryLine("4", False, False)
            Case Key.NumPad5
                ConsoleReference.PrintStringToEnTryLine("5", False, False)
            Case Key.NumPad6
                ConsoleReference.PrintStringToEnTryLine("6", False, False)
            Case Key.NumPad7
                ConsoleReference.PrintStringToEnTryLine("7", False, False)
            Case Key.NumPad8
                ConsoleReference.PrintStringToEnTryLine("8", False, False)
            Case Key.NumPad9
                ConsoleReference.PrintStringToEnTryLine("9", False, False)
            Case Key.NumPadPeriod
                ConsoleReference.PrintStringToEnTryLine(".", False, False)
            Case Key.NumPadSlash
                ConsoleReference.PrintStringToEnTryLine("/", False, False)
            Case Key.NumPadStar
                ConsoleReference.PrintStringToEnTryLine("*", False, False)
            Case Key.NumPadPlus
                ConsoleReference.PrintStringToEnTryLine("+", False, False)
            Case Key.NumPadMinus
                ConsoleReference.PrintStringToEnTryLine("-", False, False)
            Case Key.LeftBracket
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("{", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("[", False, False)
                End If
            Case Key.RightBracket
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("}", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("]", False, False)
                End If
            Case Key.Semicolon
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine(":", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine(";", False, False)
                End If
            ' The doubled quote is Visual Basic's escape for a single double-quote character, so
            ' Shift+Apostrophe types a double quote.
            Case Key.Apostrophe
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine("""", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("'", False, False)
                End If
            ' Letters are derived from the enum member name rather than a table: Key.Q.ToString
            ' gives "Q", and Chars(0) takes that one character. It is then upper-cased with Shift
            ' ("Q") or lower-cased without it ("q"). Caps Lock state is not consulted.
            Case Key.A, Key.B, Key.C, Key.D, Key.E, Key.F, Key.G, Key.H, Key.I, Key.J, Key.K, Key.L, Key.M, Key.N, Key.O, Key.P, Key.Q, Key.R, Key.S, Key.T, Key.U, Key.V, Key.W, Key.X, Key.Y, Key.Z
                If Shift = True Then
                    ConsoleReference.PrintStringToEnTryLine(Key.ToString.ToUpper.Chars(0), False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine(Key.ToString.ToLower.Chars(0), False, False)
                End If
            ' Keys not listed, including function and arrow keys, are ignored without error.
            Case Else
                Return
        End Select
    End Sub
    ''' <summary>
    ''' Leaves ConsoleReference as Nothing. It must be assigned before SendKey has any effect.
    ''' </summary>
    Sub New()
    End Sub
    ''' <summary>
    ''' Binds the handler to a console immediately, so it is ready for SendKey.
    ''' </summary>
    Sub New(ByVal Console As xGameConsole.Console)
        ConsoleReference = Console
    End Sub
    ''' <summary>
    ''' The disposing argument separates an explicit Dispose call (True) from other callers. The
    ''' managed console reference is released only when it is True. The flag is set afterwards in
    ''' either case, so later calls skip cleanup.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not disposed = True Then
            If disposing = True Then
                ConsoleReference = Nothing
            End If
        End If
        disposed = True
    End Sub
    ''' <summary>
    ''' Releases the console reference. Suppressing finalization tells the garbage collector that no
    ''' finalizer needs to run for this object after explicit disposal.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
