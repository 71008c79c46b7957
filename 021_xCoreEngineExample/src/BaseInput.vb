''' <summary>
''' Keyboard component for the engine. On connect it opens a DirectInput keyboard under the name
''' "KB", binds it to the renderer's window looked up in the engine's Varibles, and hooks that
''' window's closing event. Each Execute polls the pressed keys and asks the engine to stop when
''' Escape is down, and a user closing the window is turned into the same stop request. OnDisconnect
''' undoes the keyboard and event setup, and Dispose runs it at most once.
''' </summary>
Public Class BaseInput
    Implements xCoreEngine.IGameComponent, IDisposable

    Protected Friend mblnIsConnected As Boolean = False
    Protected Friend mobjEngine As BaseEngine

    Private Const mstrKBName As String = "KB"

    Public Sub Execute() Implements xCoreEngine.IGameComponent.Execute

        Dim mobjKeys() As Microsoft.DirectX.DirectInput.Key = Nothing
        ' Pressed keys are read by the device name given to InitKeyboard, so mstrKBName must match
        ' across every keyboard call.
        DXTools.Keyboard.GetPressedKBKeys(mstrKBName, mobjKeys)

        For Each Key As Microsoft.DirectX.DirectInput.Key In mobjKeys
            If Key = Microsoft.DirectX.DirectInput.Key.Escape Then
                mobjEngine.StopRunning()
                Return
            End If
        Next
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
        ' The cast throws unless the engine is a BaseEngine, which the Varibles lookup below
        ' needs.
        mobjEngine = CType(Engine, BaseEngine)

        DXTools.Keyboard.InitKeyboard(mstrKBName, True)

        Dim mobjRenderer As BaseRenderer = Nothing
        ' The renderer must already be registered under vRENDERER; otherwise GetValue leaves
        ' mobjRenderer as Nothing and the next line fails.
        mobjEngine.Varibles.GetValue(BaseEngine.vRENDERER, mobjRenderer)
        DXTools.Keyboard.SetKBCooperativeLevel(mstrKBName, mobjRenderer.GetControl, Microsoft.DirectX.DirectInput.CooperativeLevelFlags.NonExclusive Or Microsoft.DirectX.DirectInput.CooperativeLevelFlags.Background)
        DXTools.Keyboard.AcquireKeyboard(mstrKBName)

        Dim mobjForm As System.Windows.Forms.Form = CType(mobjRenderer.GetControl, System.Windows.Forms.Form)
        AddHandler mobjForm.FormClosing, AddressOf Form_Closing

        mblnIsConnected = True

    End Sub

    Private Sub Form_Closing(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' Only user closes are cancelled and turned into a stop request; other close reasons let
        ' the form close.
        If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then
            mobjEngine.StopRunning()
            e.Cancel = True
        End If
    End Sub

    Public Sub OnDisconnect() Implements xCoreEngine.IGameComponent.OnDisconnect
        DXTools.Keyboard.ShutDownKeyboard(mstrKBName)

        Dim mobjRenderer As BaseRenderer = Nothing
        mobjEngine.Varibles.GetValue(BaseEngine.vRENDERER, mobjRenderer)
        Dim mobjForm As System.Windows.Forms.Form = CType(mobjRenderer.GetControl, System.Windows.Forms.Form)
        RemoveHandler mobjForm.FormClosing, AddressOf Form_Closing

        mblnIsConnected = False
    End Sub

    Private disposed As Boolean = False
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
