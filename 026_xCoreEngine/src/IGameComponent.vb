''' <summary>
''' Contract for each unit the engine's Run loop executes while connected and enabled.
''' </summary>
Public Interface IGameComponent

    ReadOnly Property IsConnected() As Boolean

    Property Enabled() As Boolean

    Sub OnConnect(ByVal Engine As xCoreEngine)

    Sub OnDisconnect()

    Sub Execute()

End Interface
