''' <summary>
''' Supplies a map under the name "Map 1 (test map)" through the IMap contract. Connect and
''' Disconnect run no code and raise none of the three connection events, and IsConnected has no
''' Return, so Visual Basic hands back False.
''' </summary>
Public Class Map1
    Implements IMap

    Public Event ConnectionFailure As IMap.ConnectionFailureEventHandler Implements IMap.ConnectionFailure
    Public Event ConnectionSuccess As IMap.ConnectionSuccessEventHandler Implements IMap.ConnectionSuccess
    Public Event Disconnected As IMap.DisconnectedEventHandler Implements IMap.Disconnected

    Private mblnConnected As Boolean

    Public Sub Connect() Implements IMap.Connect
        
    End Sub

    Public Sub Disconnect() Implements IMap.Disconnect

    End Sub

    Public ReadOnly Property IsConnected() As Boolean Implements IMap.IsConnected
        Get

        End Get
    End Property

    Public ReadOnly Property Name() As String Implements IMap.Name
        Get
            Return "Map 1 (test map)"
        End Get
    End Property
End Class
