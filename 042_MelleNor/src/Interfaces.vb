Option Strict On
Option Explicit On

''' <summary>
''' Represents an object that can control a rendering system and associated items.
''' </summary>
''' <remarks>All implementations must allow only one instance to be connected to a MelleNor and should be thread
''' safe since it is likely that they will be run from a separate thread.</remarks>
Public Interface IRender
    ''' <summary>
    ''' Terminate receives no engine, so an implementation that needs it at shutdown must keep
    ''' the reference passed here.
    ''' </summary>
    Sub Initilize(ByVal Engine As ZiderGameEngine)
    Sub Terminate()

    ReadOnly Property IsInitilized() As Boolean

#Region "Scene Rendering"
    Sub BeginRender()
    Sub EndRender()

    Sub RenderScene()
#End Region

#Region "Menu Rendering"
    Sub BeginRenderingMenu()

    Sub RenderMenu(ByVal Menu As Menu)

    Sub EndRenderingMenu()
#End Region

#Region "Console Rendering"
    Sub BeginRenderingConsole()
    Sub RenderConsole()
    Sub EndRenderingConsole()
#End Region

End Interface

Public Interface IControllerValue
    Property Value() As Single
End Interface

Public Interface IControllerFunction
    Function Execute(ByVal sourceValue As Single) As Single
End Interface

Public Interface IGame

    Sub Initilize(ByVal Engine As ZiderGameEngine)
    Sub Terminate()

    ReadOnly Property IsInitilized() As Boolean

    ReadOnly Property Description() As String
    ReadOnly Property Name() As String
    ReadOnly Property UniqueID() As String

End Interface

Public Interface IScript
    ''' <summary>
    ''' The engine is passed on every call, so a script need not hold a reference between runs.
    ''' </summary>
    Sub Execute(ByVal Engine As ZiderGameEngine)
End Interface

Public Interface IPlugin
    ''' <summary>
    ''' OnDisconnect takes no arguments, so the engine given here must be kept if it is needed
    ''' when disconnecting.
    ''' </summary>
    Sub OnConnect(ByVal Engine As ZiderGameEngine)
    Sub OnDisconnect()
    ReadOnly Property IsConnected() As Boolean
End Interface
