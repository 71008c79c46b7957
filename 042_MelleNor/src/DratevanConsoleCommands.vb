' Adds console commands that set or read the render target control's Text and that load command
' extenders from a file into the engine. The constructor stores the engine and takes its console.
' OnConnect lets BaseCommands connect first and then registers each handler under a command name
' read from resources. Handlers get the typed arguments as a string array and return a string or
' Nothing.
Imports xGameConsole.GenericCommands
Imports ComponentModel = System.ComponentModel

''' <summary>
''' Provides commands for the console module.
''' </summary>
Public Class DratevanConsoleCommands
    Inherits BaseCommands

    Protected Friend mobjEngine As ZiderGameEngine

#Region "Initilize"
    ''' <summary>
    ''' Creates a new extender command extender linked to the provided game engine.
    ''' </summary>
    Public Sub New(ByVal Engine As ZiderGameEngine)
        MyBase.New()
        If Engine Is Nothing Then Throw New ArgumentNullException("Engine")
        mobjEngine = Engine
        ConsoleReference = mobjEngine.Console
    End Sub
#End Region

#Region "Commands"
    ''' <summary>
    ''' Raises the AddCommands call.
    ''' </summary>
    Public Overrides Sub OnConnect(ByVal Manager As xGameConsole.CommandManager, ByVal ExtenderManager As xGameConsole.CommandExtenderManager)
        MyBase.OnConnect(Manager, ExtenderManager)

        DoAddCommand(My.Resources.Con_LoadExtender, AddressOf DoLoadExtender)
        DoAddCommand(My.Resources.Con_SetWindowCaption, AddressOf DoSetWindowCaption)
        DoAddCommand(My.Resources.Con_GetWindowCaption, AddressOf DoGetWindowCaption)
    End Sub

    <ComponentModel.Category("Utility"), _
     ComponentModel.Description("Sets the Text property of the render target control.")> _
    Private Function DoSetWindowCaption(ByVal Args() As String) As String
        ' Arguments are rejoined with single spaces, so {"My", "Game"} sets "My Game"; the text
        ' read back from the control is returned.
        mobjEngine.Control.Text = String.Join(" ", Args)
        Return mobjEngine.Control.Text
    End Function

    <ComponentModel.Category("Utility"), _
     ComponentModel.Description("Gets the Text property of the render target control.")> _
    Private Function DoGetWindowCaption(ByVal Args() As String) As String
        Return mobjEngine.Control.Text
    End Function

    <ComponentModel.Category("Utility"), _
     ComponentModel.Description("Loads a console extender.")> _
    Private Function DoLoadExtender(ByVal Args() As String) As String
        If Args Is Nothing Then Return Nothing
        If Args.Length = 0 Then Return Nothing

        Args = mobjManager.ProcessArguments(Args)

        Dim Objects() As xGameConsole.ICommandExtender = Nothing
        Dim Filename As String = String.Empty
        Dim Index As Integer = 0
        ' A leading "loadall" is skipped and then requires exactly one more argument. {"loadall",
        ' "x.dll"} builds Filename from index 1, while {"loadall", "a", "b"} returns Nothing.
        ' Without it the path is built from index 0 onward.
        If Args(0).Trim.ToLower = "loadall" Then Index = 1
        If Index = 1 AndAlso Not Args.Length = 2 Then Return Nothing

        Filename = xGameConsole.Helpers.StringArrayToString(Args, Index, " "c)
        ' A missing file ends the command quietly with Nothing, as empty or null arguments do
        ' above.
        If Not System.IO.File.Exists(Filename) Then Return Nothing

        Objects = xGameConsole.CommandExtenderManager.LoadExtenderObjects(Filename, Nothing, Nothing)
        mobjEngine.ConsoleExtentionsManager.AddRange(Objects, True)

        Return Nothing
    End Function
#End Region

End Class
