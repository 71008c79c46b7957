' Registers console commands that stop the engine and push or pop menus on its menu stack. The
' constructor stores the engine and takes its console, and OnConnect lets BaseCommands connect
' before registering each handler under a command name from resources. All three handlers return
' Nothing.
Imports xGameConsole.GenericCommands
Imports ComponentModel = System.ComponentModel

''' <summary>
''' Provides commands for the game engine.
''' </summary>
Public Class DratevanGameCommands
    Inherits BaseCommands

    Protected Friend mobjEngine As ZiderGameEngine

#Region "Initilize"
    ''' <summary>
    ''' Creates a new command extender linked to the provided game engine.
    ''' </summary>
    Public Sub New(ByVal Engine As ZiderGameEngine)
        MyBase.New()
        If Engine Is Nothing Then Throw New ArgumentNullException("Engine")
        mobjEngine = Engine
        ConsoleReference = mobjEngine.Console
    End Sub
#End Region

    ''' <summary>
    ''' Raises the AddCommands call.
    ''' </summary>
    Public Overrides Sub OnConnect(ByVal Manager As xGameConsole.CommandManager, ByVal ExtenderManager As xGameConsole.CommandExtenderManager)
        MyBase.OnConnect(Manager, ExtenderManager)

        DoAddCommand(My.Resources.Con_Quit, AddressOf DoQuit)
        DoAddCommand(My.Resources.Con_PushMenu, AddressOf DoPushMenu)
        DoAddCommand(My.Resources.Con_PopMenu, AddressOf DoPopMenu)
    End Sub

    <ComponentModel.Category("Game"), _
     ComponentModel.Description("Quits the game.")> _
    Private Function DoQuit(ByVal Args() As String) As String
        mobjEngine.StopRunning()
        Return Nothing
    End Function

    <ComponentModel.Category("Menus"), _
     ComponentModel.Description("Pushes a menu onto the menu stack.")> _
    Private Function DoPushMenu(ByVal Args() As String) As String
        ' Arguments are joined with spaces and tried first as a path as given, with relative names
        ' resolving against the working directory, then under the engine's Menus data path. For
        ' {"main.xml"} with no main.xml in the working directory, GetFilePath(DataPaths.Menus,
        ' "main.xml") is checked. If neither exists, nothing is pushed and no message appears.
        Dim Filename As String = String.Join(Space(1), Args)
        If System.IO.File.Exists(Filename) Then
            mobjEngine.MenuStack.Push(Filename)
        Else
            Filename = mobjEngine.GetFilePath(DataPaths.Menus, Filename)
            If System.IO.File.Exists(Filename) Then
                mobjEngine.MenuStack.Push(Filename)
            End If
        End If
        Return Nothing
    End Function

    <ComponentModel.Category("Menus"), _
     ComponentModel.Description("Removes the topmost menu from the menu stack.")> _
    Private Function DoPopMenu(ByVal Args() As String) As String
        mobjEngine.MenuStack.Pop()
        Return Nothing
    End Function

End Class
