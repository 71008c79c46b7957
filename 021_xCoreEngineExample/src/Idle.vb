''' <summary>This game component replaces the traditional clr message pump,
''' and is required for any application that uses 'xCoreEngine'.
''' </summary>
Public Class Idle
    Implements xCoreEngine.IGameComponent, IDisposable

    Protected Friend mblnIsConnected As Boolean = False
    Protected Friend mobjEngine As BaseEngine

    Public Sub Execute() Implements xCoreEngine.IGameComponent.Execute
        ' Processes pending window messages each time the engine runs this component, so the form
        ' repaints and raises events such as the FormClosing that BaseInput handles; with this
        ' component disabled those messages wait.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public ReadOnly Property IsConnected() As Boolean Implements xCoreEngine.IGameComponent.IsConnected
        Get
            Return mblnIsConnected
        End Get
    End Property

    Protected Friend mblnEnabled As Boolean = True

    ''' <summary>
    ''' The engine's Run executes the component only while this is True.
    ''' </summary>
    Public Property Enabled() As Boolean Implements xCoreEngine.IGameComponent.Enabled
        Get
            Return mblnEnabled
        End Get
        Set(ByVal Value As Boolean)
            mblnEnabled = Value
        End Set
    End Property

    Public Sub OnConnect(ByVal Engine As xCoreEngine.xCoreEngine) Implements xCoreEngine.IGameComponent.OnConnect
        ' The cast throws unless the engine is a BaseEngine.
        mobjEngine = CType(Engine, BaseEngine)

        mblnIsConnected = True
    End Sub

    Public Sub OnDisconnect() Implements xCoreEngine.IGameComponent.OnDisconnect
        ' Idle holds no resources, so disconnecting only clears the connected flag.
        mblnIsConnected = False
    End Sub

    Private disposed As Boolean = False
    ''' <summary>
    ''' The disposed flag makes a second Dispose a no-op; OnDisconnect runs only on the first call
    ''' with disposing True.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                OnDisconnect()

                mobjEngine = Nothing
            End If
        End If
        disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
