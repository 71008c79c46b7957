' Turns DirectInput key codes into edits on an xGameConsole.Console. SendKey is the single entry
' point: it maps each key either to a console action (backspace, processing the entry line,
' toggling the console's state) or to one character added to the entry line. Characters follow the
' US keyboard layout, and the Shift flag picks the upper symbol of each key, while keypad keys
' ignore Shift. All output goes through the public ConsoleReference field, and when that field is
' Nothing, whether never set or cleared by Dispose, SendKey does nothing. The console must
' therefore be assigned, through the field or the one-argument constructor, before keys are sent.
Imports Microsoft.DirectX.DirectInput
Imports MelleNor
Imports System.Windows.Forms
Public Class ConsoleInput
    Implements IDisposable
    ''' <summary>
    ''' Target of every action SendKey performs. Because it is a public field, the console can be
    ''' swapped between calls without creating a new object.
    ''' </summary>
    Public ConsoleReference As xGameConsole.Console
    ''' <summary>
    ''' Key that toggles the console's state. It can be reassigned, and SendKey compares against its
    ''' current value on each call.
    ''' </summary>
    Public ToggleKey As Key = Key.Grave
    Private disposed As Boolean = False
    Public Sub SendKey(ByVal Key As Key, Optional ByVal Ctrl As Boolean = False, Optional ByVal Shift As Boolean = False, Optional ByVal Alt As Boolean = False)

        ' With no console there is nothing to write to, so every key is ignored.
        If ConsoleReference Is Nothing Then Return
        ' Keys without a Case, such as arrows or function keys, match nothing and change nothing.
        Select Case Key
            ' Select Case takes the first matching Case, so BackSpace is handled here even if
            ' ToggleKey were set to BackSpace, and the console would then never toggle.
            Case Microsoft.DirectX.DirectInput.Key.BackSpace
                ConsoleReference.Backspace(1)
            ' This Case reads the field at run time and sits above the letter and punctuation
            ' cases. Setting ToggleKey to Key.Q, for example, makes Q toggle the console instead
            ' of typing q.
            Case Me.ToggleKey
                ' With Shift held, the toggle key types a tilde and leaves the console's state
                ' alone, whatever key ToggleKey is set to.
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("~", False, False)
                    Return
                End If
                ConsoleReference.ToggleState()
            ' Both the main Enter key and the keypad Enter hand the entry line to
            ' ProcessEntryLine.
            Case Microsoft.DirectX.DirectInput.Key.Return, Microsoft.DirectX.DirectInput.Key.NumPadEnter
                Me.ConsoleReference.ProcessEntryLine(True)
            Case Microsoft.DirectX.DirectInput.Key.Space
                ConsoleReference.PrintStringToEnTryLine(" ", False, False)
            ' From here on, punctuation pairs follow the US layout: for example, BackSlash types a
            ' backslash, or a vertical bar when Shift is True.
            Case Microsoft.DirectX.DirectInput.Key.BackSlash
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("|", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("\", False, False)
                End If
            Case Microsoft.DirectX.DirectInput.Key.Slash
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("?", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("/", False, False)
                End If
            Case Microsoft.DirectX.DirectInput.Key.Comma
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("<", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine(",", False, False)
                End If
            Case Microsoft.DirectX.DirectInput.Key.Period
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine(">", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine(".", False, False)
                End If
            Case Microsoft.DirectX.DirectInput.Key.Minus
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("_", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("-", False, False)
                End If
            Case Microsoft.DirectX.DirectInput.Key.Equals
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("+", False, False)
                Else
                    ConsoleReference.PrintStringToEnTryLine("=", False, False)
                End If
            ' For top-row digits, Shift types the US symbol above the digit, so D1 gives '!' and
            ' D8 gives '*'. The early Return skips the plain digit below.
            Case Microsoft.DirectX.DirectInput.Key.D0
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine(")", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("0", False, False)
            Case Microsoft.DirectX.DirectInput.Key.D1
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("!", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("1", False, False)
            Case Microsoft.DirectX.DirectInput.Key.D2
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("@", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("2", False, False)
            Case Microsoft.DirectX.DirectInput.Key.D3
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("#", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("3", False, False)
            Case Microsoft.DirectX.DirectInput.Key.D4
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("$", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("4", False, False)
            Case Microsoft.DirectX.DirectInput.Key.D5
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("%", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("5", False, False)
            Case Microsoft.DirectX.DirectInput.Key.D6
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("^", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("6", False, False)
            Case Microsoft.DirectX.DirectInput.Key.D7
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("&", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("7", False, False)
            Case Microsoft.DirectX.DirectInput.Key.D8
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("*", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("8", False, False)
            Case Microsoft.DirectX.DirectInput.Key.D9
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("(", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("9", False, False)
            ' Keypad digits and operators always type the same character because Shift is not
            ' checked, so NumPad8 gives '8' even when Shift is True.
            Case Microsoft.DirectX.DirectInput.Key.NumPad0
                Me.ConsoleReference.PrintStringToEnTryLine("0", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPad1
                Me.ConsoleReference.PrintStringToEnTryLine("1", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPad2
                Me.ConsoleReference.PrintStringToEnTryLine("2", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPad3
                Me.ConsoleReference.PrintStringToEnTryLine("3", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPad4
                Me.ConsoleReference.PrintStringToEnTryLine("4", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPad5
                Me.ConsoleReference.PrintStringToEnTryLine("5", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPad6
                Me.ConsoleReference.PrintStringToEnTryLine("6", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPad7
                Me.ConsoleReference.PrintStringToEnTryLine("7", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPad8
                Me.ConsoleReference.PrintStringToEnTryLine("8", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPad9
                Me.ConsoleReference.PrintStringToEnTryLine("9", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPadPeriod
                Me.ConsoleReference.PrintStringToEnTryLine(".", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPadSlash
                Me.ConsoleReference.PrintStringToEnTryLine("/", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPadStar
                Me.ConsoleReference.PrintStringToEnTryLine("*", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPadPlus
                Me.ConsoleReference.PrintStringToEnTryLine("+", False, False)
            Case Microsoft.DirectX.DirectInput.Key.NumPadMinus
                Me.ConsoleReference.PrintStringToEnTryLine("-", False, False)
            ' Brackets switch to braces with Shift: LeftBracket gives '[' or '{'.
            Case Microsoft.DirectX.DirectInput.Key.LeftBracket
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("{", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("[", False, False)
            Case Microsoft.DirectX.DirectInput.Key.RightBracket
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine("}", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("]", False, False)
            Case Microsoft.DirectX.DirectInput.Key.SemiColon
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine(":", False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine(";", False, False)
            ' ControlChars.Quote supplies the double-quote character without the doubling a VB
            ' string literal would need.
            Case Microsoft.DirectX.DirectInput.Key.Apostrophe
                If Shift Then
                    ConsoleReference.PrintStringToEnTryLine(ControlChars.Quote, False, False)
                    Return
                End If
                ConsoleReference.PrintStringToEnTryLine("'", False, False)
            ' All 26 letter keys share one branch. The character comes from the enum member's
            ' name, whose first character is the letter itself; for example, Key.G.ToString gives
            ' "G".
            Case Microsoft.DirectX.DirectInput.Key.A, Microsoft.DirectX.DirectInput.Key.B, Microsoft.DirectX.DirectInput.Key.C, Microsoft.DirectX.DirectInput.Key.D, Microsoft.DirectX.DirectInput.Key.E, Microsoft.DirectX.DirectInput.Key.F, Microsoft.DirectX.DirectInput.Key.G, Microsoft.DirectX.DirectInput.Key.H, Microsoft.DirectX.DirectInput.Key.I, Microsoft.DirectX.DirectInput.Key.J, Microsoft.DirectX.DirectInput.Key.K, Microsoft.DirectX.DirectInput.Key.L, Microsoft.DirectX.DirectInput.Key.M, Microsoft.DirectX.DirectInput.Key.N, Microsoft.DirectX.DirectInput.Key.O, Microsoft.DirectX.DirectInput.Key.P, Microsoft.DirectX.DirectInput.Key.Q, Microsoft.DirectX.DirectInput.Key.R, Microsoft.DirectX.DirectInput.Key.S, Microsoft.DirectX.DirectInput.Key.T, Microsoft.DirectX.DirectInput.Key.U, Microsoft.DirectX.DirectInput.Key.V, Microsoft.DirectX.DirectInput.Key.W, Microsoft.DirectX.DirectInput.Key.X, Microsoft.DirectX.DirectInput.Key.Y, Microsoft.DirectX.DirectInput.Key.Z
                If Shift Then
                    ' Case depends only on Shift, so Key.G gives 'G' when Shift is True. The
                    ' indexed Char widens to a one-character String for the call.
                    ConsoleReference.PrintStringToEnTryLine(Key.ToString.ToUpper()(0), False, False)
                    Return
                End If
                ' Without Shift the name is lowered first, so Key.G gives 'g'.
                ConsoleReference.PrintStringToEnTryLine(Key.ToString.ToLower()(0), False, False)
        End Select
    End Sub
    ''' <summary>
    ''' Leaves ConsoleReference as Nothing, so SendKey ignores every key until the field is
    ''' assigned.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Binds the console at once, so the object is ready for SendKey.
    ''' </summary>
    Public Sub New(ByVal Console As xGameConsole.Console)
        Me.ConsoleReference = Console
    End Sub
    ''' <summary>
    ''' The only thing released is the console reference. disposing is True on the path through the
    ''' public Dispose.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' Dropping the console turns later SendKey calls into no-ops through the Nothing
                ' check at the top.
                Me.ConsoleReference = Nothing
            End If
        End If
        ' Marks the object as disposed so that a repeated Dispose skips the release.
        Me.disposed = True
    End Sub

    ''' <summary>
    ''' Public entry point of the dispose pattern, and it can be called more than once.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector not to finalize this object, since cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub

End Class
