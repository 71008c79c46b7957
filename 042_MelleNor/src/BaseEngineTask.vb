' Abstract base for engine tasks. It keeps the engine passed at construction and tracks the
' connected and enabled state required by IGameComponent. Each subclass supplies the per-cycle
' work in Execute. A disconnect also disables the task.
Imports xCoreEngine

Public MustInherit Class BaseEngineTask
    Implements IGameComponent, IDisposable


    Protected Friend mblnIsConnected As Boolean = False
#Region "Variables"
    ''' <summary>
    ''' Declared WithEvents so subclasses can attach Handles clauses to engine events, as
    ''' GetUserInputTask does for ControlChanged.
    ''' </summary>
    Protected Friend WithEvents mobjEngine As ZiderGameEngine
    Protected Friend mblnEnabled As Boolean = True
#End Region
#Region "Constructor"
    Public Sub New(ByVal Engine As ZiderGameEngine)
        Me.mobjEngine = Engine
    End Sub
#End Region
#Region "IGameComponent"
    Public ReadOnly Property IsConnected() As Boolean Implements xCoreEngine.IGameComponent.IsConnected
        Get
            Return Me.mblnIsConnected
        End Get
    End Property
    ''' <summary>
    ''' Only sets the connected flag; the engine passed here is not stored, so mobjEngine stays the
    ''' one given to the constructor.
    ''' </summary>
    Public Overridable Sub OnConnect(ByVal Engine As xCoreEngine.xCoreEngine) Implements xCoreEngine.IGameComponent.OnConnect
        Me.mblnIsConnected = True
    End Sub
    ''' <summary>
    ''' Disconnecting also clears Enabled, and reconnecting does not restore it, so a reconnected
    ''' task stays disabled until Enabled is set to True again.
    ''' </summary>
    Public Overridable Sub OnDisconnect() Implements xCoreEngine.IGameComponent.OnDisconnect
        Me.mblnIsConnected = False
        Me.mblnEnabled = False
    End Sub

    Protected Friend disposedValue As Boolean = False        ' To detect redundant calls
    ''' <summary>
    ''' Overrides must call this base version; it only records that disposal has happened.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Overridable Property Enabled() As Boolean Implements xCoreEngine.IGameComponent.Enabled
        Get
            Return mblnEnabled
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnEnabled = Value
        End Set
    End Property
#End Region
    Public MustOverride Sub Execute() Implements IGameComponent.Execute

End Class
