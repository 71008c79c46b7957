''' <summary>
''' Contract for a named map with connect and disconnect calls, a connection flag, and events
''' reporting success, failure and disconnection.
''' </summary>
Public Interface IMap
    ReadOnly Property Name As String
    Sub Connect()
    Sub Disconnect()
    ReadOnly Property IsConnected As Boolean

    Event ConnectionFailure(ByVal sender As Object, ByVal e As System.EventArgs)
    Event ConnectionSuccess(ByVal sender As Object, ByVal e As System.EventArgs)
    Event Disconnected(ByVal sender As Object, ByVal e As System.EventArgs)
End Interface
