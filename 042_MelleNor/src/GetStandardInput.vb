' Bridges a Windows Forms control's keyboard and mouse events to an xFrippery input handler, and
' re-raises that handler's events as its own, as an engine plugin. OnConnect takes the engine's
' control and menu stack, builds the input handler over the top menu's controls and subscribes to
' every stack change. Each stack change re-points the handler at whichever menu is then on top, or
' at Nothing when the stack is empty. Raw events reach the handler only while connected, and the
' handler's click, key and mouse events are re-raised unchanged for subclasses or callers.
' OnDisconnect and Dispose undo these links, and Dispose also releases the handler.
Imports xFrippery

#Region " Input "


Public Class GetStandardInput : Implements IDisposable, IPlugin

    Public Event Click(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs)
    Public Event KeyDown(ByVal sender As Object, ByVal e As xFrippery.KeyEventArgs)
    Public Event KeyPressed(ByVal sender As Object, ByVal e As xFrippery.KeyPressEventArgs)
    Public Event KeyUp(ByVal sender As Object, ByVal e As xFrippery.KeyEventArgs)
    Public Event MouseDown(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs)
    Public Event MouseMove(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs)
    Public Event MouseUp(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs)

    ''' <summary>
    ''' Held WithEvents so that its ControlChanged event is handled below; it is Nothing before
    ''' OnConnect and after OnDisconnect, so the stack handlers depend on being attached only
    ''' between those two calls.
    ''' </summary>
    Protected Friend WithEvents mobjEngine As ZiderGameEngine
    Protected Friend mblnConnected As Boolean = False
    ''' <summary>
    ''' Reassigning this WithEvents field moves the Handles clauses at the end of the class to the
    ''' new handler, so the re-raised events always come from whichever handler is current.
    ''' </summary>
    Protected Friend WithEvents mobjInputHandler As xFrippery.InputHandler
    ''' <summary>
    ''' Assigning a control here attaches the KeyDown through MouseUp handlers below to it; setting
    ''' Nothing detaches them.
    ''' </summary>
    Protected Friend WithEvents mobjControl As System.Windows.Forms.Control
    #Region " IsConnected "


    Public Overridable ReadOnly Property IsConnected() As Boolean Implements IPlugin.IsConnected

        Get
            Return mblnConnected
        End Get

    End Property


    #End Region
    #Region " OnConnect "


    Public Overridable Sub OnConnect(ByVal Engine As ZiderGameEngine) Implements IPlugin.OnConnect
        ' After Dispose the call does nothing, so IsConnected stays False and no stack handlers
        ' are added.
        If disposedValue Then
        Else
            Me.mobjEngine = Engine

            Me.mobjControl = Me.mobjEngine.Control

            'create an input handler and assign the current stack's Controls
            '(this is done whether or not we have any active menus
            Dim col As ControlCollection = Nothing 'in case we have no menu on the stack
            ' Count converts to Boolean, so any nonzero count takes the top menu: with three menus
            ' stacked, Peek gives the last one pushed and its Controls go to the handler; with
            ' zero, col stays Nothing.
            If Me.mobjEngine.MenuStack.Count Then
                col = Me.mobjEngine.MenuStack.Peek().Controls
            End If
            ' Calling OnConnect again releases the handler from the earlier connection before a
            ' new one replaces it.
            If Me.mobjInputHandler IsNot Nothing Then
                Me.mobjInputHandler.Dispose()
            End If
            Me.mobjInputHandler = New xFrippery.InputHandler(col)

            'attach stack events
            AddHandler mobjEngine.MenuStack.AfterAdded, AddressOf mobjStack_AfterAdded
            AddHandler mobjEngine.MenuStack.AfterChange, AddressOf mobjStack_AfterChange
            AddHandler mobjEngine.MenuStack.AfterClear, AddressOf mobjStack_AfterClear
            AddHandler mobjEngine.MenuStack.AfterInsert, AddressOf mobjStack_AfterInsert
            AddHandler mobjEngine.MenuStack.AfterRemove, AddressOf mobjStack_AfterRemove

            ' Set last, so the forwarding handlers ignore events until the handler and the stack
            ' subscriptions exist.
            mblnConnected = True
        End If

    End Sub


    #End Region
    #Region " OnDisconnect "


    Public Overridable Sub OnDisconnect() Implements IPlugin.OnDisconnect

        ' Reads the engine stored by OnConnect, so this must follow a successful OnConnect; the
        ' removals mirror the five AddHandler calls there.
        RemoveHandler mobjEngine.MenuStack.AfterAdded, AddressOf mobjStack_AfterAdded
        RemoveHandler mobjEngine.MenuStack.AfterChange, AddressOf mobjStack_AfterChange
        RemoveHandler mobjEngine.MenuStack.AfterClear, AddressOf mobjStack_AfterClear
        RemoveHandler mobjEngine.MenuStack.AfterInsert, AddressOf mobjStack_AfterInsert
        RemoveHandler mobjEngine.MenuStack.AfterRemove, AddressOf mobjStack_AfterRemove

        mblnConnected = False

        ' Clearing the WithEvents control detaches the keyboard and mouse handlers. The input
        ' handler is kept and is released by the next OnConnect or by Dispose.
        Me.mobjControl = Nothing
        Me.mobjEngine = Nothing

    End Sub


    #End Region
    #Region " Input Manager "


    Public Overridable Property InputHandler() As xFrippery.InputHandler
        Get
            Return mobjInputHandler
        End Get
        Set(ByVal Value As xFrippery.InputHandler)
            ' The previous handler is neither disposed nor given the top menu's controls here; the
            ' new one keeps whatever Controls it holds until the next stack event runs
            ' HandleStackEvents.
            Me.mobjInputHandler = Value
        End Set
    End Property


    #End Region
    #Region " Event Handlers "


    Private Sub mobjControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjControl.KeyDown

        ' Both checks stop forwarding once disconnected or once Dispose has cleared the handler;
        ' the other five forwarding handlers use the same guard.
        If mblnConnected AndAlso Not mobjInputHandler Is Nothing Then
            mobjInputHandler.DoKeyDown(sender, e)
        End If

    End Sub


    Private Sub mobjControl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles mobjControl.KeyPress

        If mblnConnected AndAlso Not mobjInputHandler Is Nothing Then
            mobjInputHandler.DoKeyPressed(sender, e)
        End If

    End Sub


    Private Sub mobjControl_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mobjControl.KeyUp

        If mblnConnected AndAlso Not mobjInputHandler Is Nothing Then
            mobjInputHandler.DoKeyUp(sender, e)
        End If

    End Sub


    Private Sub mobjControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mobjControl.MouseDown

        If mblnConnected AndAlso Not mobjInputHandler Is Nothing Then
            mobjInputHandler.DoMouseDown(sender, e)
        End If

    End Sub


    Private Sub mobjControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mobjControl.MouseMove

        If mblnConnected AndAlso Not mobjInputHandler Is Nothing Then
            mobjInputHandler.DoMouseMove(sender, e)
        End If

    End Sub


    Private Sub mobjControl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mobjControl.MouseUp

        If mblnConnected AndAlso Not mobjInputHandler Is Nothing Then
            mobjInputHandler.DoMouseUp(sender, e)
        End If

    End Sub


    #End Region
    #Region " Stack Handlers "


    Private Sub HandleStackEvents()

        ' Covers a stack event that arrives while no handler exists, such as after the
        ' InputHandler property was set to Nothing.
        If mobjInputHandler Is Nothing Then
            Return
        End If
        ' Same nonzero test as OnConnect: an empty stack, for instance after AfterClear, leaves
        ' the handler with no controls rather than a removed menu's.
        If mobjEngine.MenuStack.Count Then
            mobjInputHandler.Controls = mobjEngine.MenuStack.Peek().Controls
        Else
            mobjInputHandler.Controls = Nothing
        End If

    End Sub


    Private Sub mobjStack_AfterAdded(ByVal sender As Object, ByVal e As CommonEventArgs.ValueEventArgs(Of Menu))
        HandleStackEvents()
    End Sub


    Private Sub mobjStack_AfterChange(ByVal sender As Object, ByVal e As CommonEventArgs.IndexValueChangeEventArgs(Of Menu))
        HandleStackEvents()
    End Sub


    Private Sub mobjStack_AfterClear(ByVal sender As Object, ByVal e As EventArgs)
        HandleStackEvents()
    End Sub


    Private Sub mobjStack_AfterInsert(ByVal sender As Object, ByVal e As CommonEventArgs.IndexValueEventArgs(Of Menu))
        HandleStackEvents()
    End Sub


    Private Sub mobjStack_AfterRemove(ByVal sender As Object, ByVal e As CommonEventArgs.IndexValueEventArgs(Of Menu))
        HandleStackEvents()
    End Sub


    #End Region

    Private disposedValue As Boolean = False        ' To detect redundant calls
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Disconnecting first removes the stack subscriptions while the engine reference
                ' is still set, since it is cleared just below.
                If Me.mblnConnected Then
                    OnDisconnect()
                End If
                ' Place any disposable objects here
                If Me.mobjInputHandler IsNot Nothing Then
                    Me.mobjInputHandler.Dispose()
                End If
                Me.mobjInputHandler = Nothing
                Me.mobjControl = Nothing
                Me.mobjEngine = Nothing
                Me.mblnConnected = False
            End If
        End If
        ' Set even when disposing is False, so a later OnConnect is ignored and a second Dispose
        ' does nothing.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Visual Basic implements this function to dispose 
    ' the class and invokes the Dispose(ByVal disposing As Boolean) function.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private Sub mobjEngine_ControlChanged(ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control) Handles mobjEngine.ControlChanged
        ' Reassigning the WithEvents field unhooks the key and mouse handlers from the old control
        ' and attaches them to the new one.
        Me.mobjControl = Nothing
        Me.mobjControl = NewValue
    End Sub

    Private Sub mobjInputHandler_Click(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs) Handles mobjInputHandler.Click
        ' Re-raised with the input handler's own sender and arguments; the six handlers below do
        ' the same for their events, and this is how subclasses such as MenuHandler receive input
        ' through MyBase.
        RaiseEvent Click(sender, e)
    End Sub
    Private Sub mobjInputHandler_KeyDown(ByVal sender As Object, ByVal e As xFrippery.KeyEventArgs) Handles mobjInputHandler.KeyDown
        RaiseEvent KeyDown(sender, e)
    End Sub
    Private Sub mobjInputHandler_KeyPressed(ByVal sender As Object, ByVal e As xFrippery.KeyPressEventArgs) Handles mobjInputHandler.KeyPressed
        RaiseEvent KeyPressed(sender, e)
    End Sub
    Private Sub mobjInputHandler_KeyUp(ByVal sender As Object, ByVal e As xFrippery.KeyEventArgs) Handles mobjInputHandler.KeyUp
        RaiseEvent KeyUp(sender, e)
    End Sub
    Private Sub mobjInputHandler_MouseDown(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs) Handles mobjInputHandler.MouseDown
        RaiseEvent MouseDown(sender, e)
    End Sub
    Private Sub mobjInputHandler_MouseMove(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs) Handles mobjInputHandler.MouseMove
        RaiseEvent MouseMove(sender, e)
    End Sub
    Private Sub mobjInputHandler_MouseUp(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs) Handles mobjInputHandler.MouseUp
        RaiseEvent MouseUp(sender, e)
    End Sub
End Class


#End Region
