Imports xGameConsole

'.:: Class to provide a standard set of console commands for the xGameConsole classes ::.
'     First usage of xGameConsole in xGE... need some standard commands (and not those baked into the console service itself...)
Public Class StandardConsoleCommands
    'maybe we'll want to support multiple versions of MELDENEX someday...
    '...do we need access to the engine reference?
    Inherits xGameConsole.GenericCommands.BaseCommands

    ''' <summary>
    ''' Kept so commands can reach the engine; its console also becomes the base class console.
    ''' </summary>
    Protected Friend mobjEngine As Blockanoidz

    '.:: BASE COMMAND CLASS OVERRIDES ::.
    Public Overrides Sub OnConnect(ByVal Manager As xGameConsole.CommandManager, ByVal ExtenderManager As xGameConsole.CommandExtenderManager)
        ' Only passes through to the base; no extra commands are registered here.
        MyBase.OnConnect(Manager, ExtenderManager)
    End Sub

    '.:: CONSTRUCTOR ::.
    Public Sub New(ByVal Engine As Blockanoidz)
        'we are not a contained command class, so no owner..
        'we are not a specialized parent class for other commands, so no parent...
        If Engine Is Nothing Then Throw New ArgumentNullException("Engine")
        mobjEngine = Engine
        ' Only Engine is checked for Nothing above; a missing inner Engine fails here.
        MyBase.ConsoleReference = mobjEngine.Engine.Console
    End Sub

End Class
