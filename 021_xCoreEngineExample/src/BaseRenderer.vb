''' <summary>
''' Render component built on the example base class. OnConnect runs DoInit to set up Direct3D with
''' a 16-bit depth buffer, each Execute begins and ends a scene, and OnDisconnect runs DoCleanUp.
''' GetControl exposes the window that the input component binds its keyboard to and whose closing
''' it intercepts. Dispose calls OnDisconnect once, guarded by a flag.
''' </summary>
Public Class BaseRenderer
    Inherits DXTTesterExt.BaseExample
    Implements xCoreEngine.IGameComponent, IDisposable

    Protected Friend mblnIsConnected As Boolean = False
    Protected Friend mobjEngine As BaseEngine

    Public Function GetControl() As System.Windows.Forms.Control
        Return mobjForm
    End Function

    Public Sub Execute() Implements xCoreEngine.IGameComponent.Execute

        ' Nothing is drawn between the two calls; any content for a frame goes between them.
        DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
        DXTools.Graphics.EndScene(True, Microsoft.DirectX.Direct3D.Filter.None, -1)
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


    ''' <summary>Recives when this componet has been added to the game engine.</summary>
    Public Sub OnConnect(ByVal Engine As xCoreEngine.xCoreEngine) Implements xCoreEngine.IGameComponent.OnConnect
        mobjEngine = CType(Engine, BaseEngine)

        'Setup the renderer!
        DoInit(True, False, Microsoft.DirectX.Direct3D.DepthFormat.D16)

        mblnIsConnected = True
    End Sub


    ''' <summary>Recives a command for the removal of this componet.</summary>
    Public Sub OnDisconnect() Implements xCoreEngine.IGameComponent.OnDisconnect

        'Cleanup all used resources!
        DoCleanUp()

        mblnIsConnected = False
    End Sub

    Private disposed As Boolean = False
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' OnDisconnect runs before mobjEngine is cleared, and the disposed flag keeps
                ' DoCleanUp from running again on a second Dispose.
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
