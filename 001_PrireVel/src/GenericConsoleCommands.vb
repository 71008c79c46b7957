Option Explicit On
Option Strict On

Imports xGameConsole
Imports System.ComponentModel

''' <summary>
''' Console commands bound to one game; connecting registers "quit".
''' </summary>
Public Class GenericConsoleCommands
    Inherits GenericCommands.BaseCommands
    
#Region "Variables"
    Protected Friend mobjGame As PrireVel
#End Region

#Region "Constructor/Destructor Methods"

    ''' <summary>
    ''' Initalizes the GenericConsoleCommand class.
    ''' </summary>
    ''' <param name="Game">Pass us a reference to our game object</param>
    Public Sub New(ByVal Game As PrireVel)
        ' Game.Console is read before mobjGame is set, so passing Nothing fails here rather than
        ' later.
        MyBase.New(Game.Console)

        'copy our reference.
        mobjGame = Game
    End Sub

    ''' <summary>
    ''' Clears all the variables out of memory.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()

        'clear our reference to our game object, so we don't have memory leaks.
        mobjGame = Nothing
    End Sub

#End Region

#Region "Commands"
    ''' <summary>
    ''' Quits the game.
    ''' </summary>
    ''' <param name="args">Ignored</param>
    ''' <returns>Nothing if the commands are not connected.</returns>
    <Description("Quits the game."), Category("Game")> _
    Public Function QuitTheGame(ByVal args() As String) As System.String
        ' Nothing means the command did not run, which callers can tell apart from the empty
        ' string returned after a quit.
        If mblnIsConnected = False Then
            Return Nothing
        End If

        'have the game quit.
        mobjGame.Halt(False)

        ' Empty string marks that the command ran.
        Return System.String.Empty
    End Function
#End Region

#Region "Overrides"

    ''' <summary>
    ''' Connect.
    ''' </summary>
    Public Overrides Sub OnConnect(ByVal Manager As CommandManager, _
        ByVal ExtenderManager As CommandExtenderManager)

        'call our base function.
        MyBase.OnConnect(Manager, ExtenderManager)

        'add our commands!
        DoAddCommand("quit", AddressOf QuitTheGame)
    End Sub

#End Region
End Class
