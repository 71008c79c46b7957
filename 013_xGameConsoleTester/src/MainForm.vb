''' <summary>
''' Hosts a game console inside a form. On load it creates the console and its command manager,
''' links them to each other, and registers command extenders: those loaded from the console's
''' assembly, plus CustomCommands. Typed text is pushed into the console's entry line when the user
''' clicks Submit or presses Enter. Console output is mirrored into txtConsole, and a "clear"
''' command also empties that box.
''' </summary>
Public Class MainForm

    Private WithEvents mobjConsole As xGameConsole.Console
    Private WithEvents mobjManager As xGameConsole.CommandManager
    Private mobjExtenderManager As xGameConsole.CommandExtenderManager

    ''' <summary>
    ''' Passed as the callback to LoadExtenderObjects, so each loaded extender deriving from
    ''' BaseCommands gets this console; other extender types are left unchanged.
    ''' </summary>
    Private Sub SetConsoleReference(ByVal e As xGameConsole.ICommandExtender)
        If TypeOf e Is xGameConsole.GenericCommands.BaseCommands Then
            Dim bc As xGameConsole.GenericCommands.BaseCommands = e
            bc.ConsoleReference = mobjConsole
        End If
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mobjConsole = New xGameConsole.Console
        mobjManager = New xGameConsole.CommandManager(mobjConsole)

        mobjConsole.Show()
        mobjConsole.CommandManager = mobjManager

        mobjExtenderManager = New xGameConsole.CommandExtenderManager(mobjManager)

        ' Extenders are loaded from the assembly file that defines the Console type.
        Dim extenders() As xGameConsole.ICommandExtender = xGameConsole.CommandExtenderManager.LoadExtenderObjects( _
        mobjConsole.GetType.Assembly.Location, Nothing, AddressOf SetConsoleReference)

        mobjExtenderManager.AddRange(extenders, True)
        mobjExtenderManager.Add(New CustomCommands(mobjConsole), True)
    End Sub

    Private Sub txtInput_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInput.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) Then
            ' Nothing is passed as EventArgs, which is fine because btnSubmit_Click never reads e.
            btnSubmit_Click(Me, Nothing)
        End If
    End Sub

    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        mobjConsole.Entryline = String.Empty
        mobjConsole.PrintStringToEnTryLine(txtInput.Text, True, False)
        txtInput.Clear()
        txtInput.Focus()
    End Sub

    Private Sub mobjConsole_AfterPrint(ByVal Sender As Object, ByVal e As xGameConsole.TextEventArgs) Handles mobjConsole.AfterPrint
        txtConsole.AppendText(e.Text + vbCrLf)
    End Sub

    Private Sub mobjManager_AfterCommandExecuted(ByVal Sender As Object, ByVal e As xGameConsole.ReturnValueEventArgs) Handles mobjManager.AfterCommandExecuted
        ' ToLower makes the match case-insensitive, so "CLEAR" also empties the mirrored output.
        If e.Command.ToLower = "clear" Then
            txtConsole.Clear()
        End If
    End Sub
End Class
