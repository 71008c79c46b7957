''' <summary>
''' Provides simple plugin methods for the game engine.
''' </summary>
Public MustInherit Class BasePlugin
    Implements IPlugin, System.IDisposable

    Protected Friend WithEvents mobjEngine As MelleNor.ZiderGameEngine
    ''' <summary>
    ''' True between OnConnect and OnDisconnect; OnConnect checks it, so only the first engine
    ''' passed in is kept.
    ''' </summary>
    Protected Friend mblnConnected As Boolean = False


#Region "Initilizers"

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes the second and later calls do nothing, so the engine reference is
        ' dropped at most once.
        If Not Me.disposedValue Then
            If disposing Then
                mobjEngine = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub
#End Region

#Region "Properties"

    Public Overridable ReadOnly Property IsConnected() As Boolean Implements IPlugin.IsConnected
        Get
            Return Me.mblnConnected
        End Get
    End Property
#End Region

#Region "Methods"
    Public Overridable Sub OnConnect(ByVal Engine As MelleNor.ZiderGameEngine) Implements IPlugin.OnConnect
        ' Repeat calls while connected return early and leave the earlier engine attached.
        ' OnDisconnect clears only the flag, not mobjEngine.
        If mblnConnected Then Return
        mobjEngine = Engine
        mblnConnected = True
    End Sub

    Public Overridable Sub OnDisconnect() Implements IPlugin.OnDisconnect
        mblnConnected = False
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
