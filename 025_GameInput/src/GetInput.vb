Imports System.Windows.Forms
Imports Microsoft.DirectX.DirectInput
Imports IxdaTra.Utility
Imports IxdaTra

''' <summary>
''' Responsable for setting up and getting the inputs from the keyboard/mouse also getting the state of the
''' keyboard or mouse.
''' </summary>
''' <remarks></remarks>
Partial Public Class GetInput
    Inherits BaseEngineTask
    Implements IIxdaTraReference(Of IxdaTra.Engine), IDisposable

    ''' <summary>
    ''' The Keyboard Device
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend mobjKB As Device

    ''' <summary>
    ''' The current keys pressed
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend mobjCurrentPressedKeys() As Key
    ''' <summary>
    ''' The list of previous keys pressed
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend mobjPreviousPressedKeys() As Key

    ''' <summary>
    ''' The current keyboard state
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend mobjCurrentKeys As KeyboardState
    ''' <summary>
    ''' The previous keyboard state
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend mobjPreviousKeys As KeyboardState

    ''' <summary>
    ''' The mouse device being used
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend mobjMouse As Device
    ''' <summary>
    ''' The current mouse state
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend mobjMouseState As MouseState
    ''' <summary>
    ''' The previous mouse state
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend mobjPreviousMouseState As MouseState
    ''' <summary>
    ''' Contains a reference to the engine
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend mobjEngine As IxdaTra.Engine
    ''' <summary>
    ''' The current Target
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend mobjTarget As Control

    ''' <summary>
    ''' Indicates whether the input is lost
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend mblnInputLost As Boolean = False

    ''' <summary>
    ''' Get the currently pressed keys
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCurrentlyPressedKeys() As Key()
        ' Reads the device directly instead of returning the array cached by Update, so the
        ' result can differ from what the last tick saw.
        Return Me.mobjKB.GetPressedKeys
    End Function

    ''' <summary>
    ''' Returns true if the keyboard manager has lost inputs
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>If it retuns true then call ReInitilize</remarks>
    Public Function IsInputLost() As Boolean
        Return Me.mblnInputLost
    End Function

    ''' <summary>
    ''' Gets the current keyboardstate
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCurrentKeys() As KeyboardState
        Return Me.mobjCurrentKeys
    End Function

    ''' <summary>
    ''' Gets the previous keyboardstate
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPreviousKeys() As KeyboardState
        Return Me.mobjPreviousKeys
    End Function

    ''' <summary>
    ''' Gets the current MouseState
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMouseState() As MouseState
        Return Me.mobjMouseState
    End Function

    ''' <summary>
    ''' Gets the previous Mouse State
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPreviousMouseState() As MouseState
        Return Me.mobjPreviousMouseState
    End Function

    ''' <summary>
    ''' Overridden method from BaseEngineTask, updates all the input values.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Execute(ByVal sender As Object, ByVal e As IxdaTra.EngineTaskExecuteEventArgs)
        Me.Update()
    End Sub

    ''' <summary>
    ''' Updates the keyboard and mouse state values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Update()
        ' The shift must happen before the read. Previous takes the old current first; reading
        ' first would leave both fields holding the same new state, and no change could be
        ' detected.
        Try
            Me.mobjPreviousKeys = Nothing
            Me.mobjPreviousKeys = Me.mobjCurrentKeys
            Me.mobjCurrentKeys = Nothing
            Me.mobjCurrentKeys = mobjKB.GetCurrentKeyboardState

            Me.mobjPreviousPressedKeys = Me.mobjCurrentPressedKeys
            Me.mobjCurrentPressedKeys = Me.mobjKB.GetPressedKeys

            Me.mobjPreviousMouseState = mobjMouseState
            Me.mobjMouseState = Me.mobjMouse.CurrentMouseState
        Catch ex As Exception
            ' Any read failure ends up here. Fields shifted before the failing call keep their
            ' new values, and only ReInitilize or a successful Aquire clears the flag.
            Me.mblnInputLost = True
        End Try
    End Sub

    ''' <summary>
    ''' Aquires the current device
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Aquire()
        ' If either Acquire throws, the method returns with the lost flag unchanged. Only a
        ' full success clears it.
        Try
            Me.mobjKB.Acquire()
            Me.mobjMouse.Acquire()
        Catch ex As Exception
            Exit Sub
        End Try

        Me.mblnInputLost = False
    End Sub

    ''' <summary>
    ''' Makes the Mouse/Keyboard exclusive to the application
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MakeExclusive()
        ' DirectInput refuses a cooperative level change on an acquired device, so each device
        ' is released, changed and acquired again in that order.
        mobjKB.Unacquire()
        ' With foreground access the device is unacquired whenever the target window loses
        ' focus.
        mobjKB.SetCooperativeLevel(mobjTarget, CooperativeLevelFlags.Exclusive Or CooperativeLevelFlags.Foreground)
        mobjKB.Acquire()

        mobjMouse.Unacquire()
        mobjMouse.SetCooperativeLevel(mobjTarget, CooperativeLevelFlags.Exclusive Or CooperativeLevelFlags.Foreground)
        mobjMouse.Acquire()
    End Sub

    ''' <summary>
    ''' Makes the Mouse/Keyboard nonexclusive to the application
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MakeNonExclusive()
        mobjKB.Unacquire()
        ' Background access keeps the devices readable while the target window is inactive.
        ' This is the same level ReInitilize sets.
        Me.mobjKB.SetCooperativeLevel(mobjTarget, CooperativeLevelFlags.NonExclusive Or CooperativeLevelFlags.Background)
        mobjKB.Acquire()

        mobjMouse.Unacquire()
        mobjMouse.SetCooperativeLevel(mobjTarget, CooperativeLevelFlags.NonExclusive Or CooperativeLevelFlags.Background)
        mobjMouse.Acquire()
    End Sub

    Public Sub New(ByVal Target As Control, ByVal Engine As IxdaTra.Engine)
        Me.mobjEngine = Engine
        ' The target must be stored before ReInitilize runs, because ReInitilize passes it to
        ' SetCooperativeLevel.
        Me.mobjTarget = Target
        Me.ReInitilize()
    End Sub

    ''' <summary>
    ''' ReLoads the keyboard and mouse, should only be called if it's lost.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReInitilize()
        Try
            ' The flag stays set while the devices are being rebuilt.
            Me.mblnInputLost = True

            If Not Me.mobjKB Is Nothing Then
                ' Any earlier device is disposed before its replacement is created.
                Me.mobjKB.Dispose()
            End If
            Me.mobjKB = Nothing
            Me.mobjKB = New Device(SystemGuid.Keyboard)
            Me.mobjKB.SetCooperativeLevel(Me.mobjTarget, CooperativeLevelFlags.NonExclusive Or CooperativeLevelFlags.Background)
            Me.mobjKB.Acquire()

            If Not Me.mobjMouse Is Nothing Then
                Me.mobjMouse.Dispose()
            End If
            Me.mobjMouse = Nothing
            Me.mobjMouse = New Device(SystemGuid.Mouse)
            Me.mobjMouse.SetCooperativeLevel(Me.mobjTarget, CooperativeLevelFlags.NonExclusive Or CooperativeLevelFlags.Background)
            Me.mobjMouse.Acquire()

            Me.mobjCurrentKeys = Me.mobjKB.GetCurrentKeyboardState
            ' Previous is seeded equal to current, so the first tick finds no change for
            ' inputs already held at start and raises no start event for them.
            Me.mobjPreviousKeys = Me.mobjCurrentKeys

            Me.mobjCurrentPressedKeys = Me.mobjKB.GetPressedKeys
            Me.mobjPreviousPressedKeys = Me.mobjCurrentPressedKeys

            Me.mobjMouseState = mobjMouse.CurrentMouseState
            Me.mobjPreviousMouseState = Me.mobjMouseState
        Catch ex As Exception
            Exit Sub
        End Try
        ' This line is reached only when the setup above did not throw, so the flag stays
        ' set if any device could not be set up.
        Me.mblnInputLost = False
    End Sub

#Region " IIxdaTraReference(Of Engine) Implementation "

    Public Property Engine() As Engine Implements IIxdaTraReference(Of Engine).Engine
        Get
            Return Me.mobjEngine
        End Get
        Set(ByVal value As Engine)
            Me.mobjEngine = value
        End Set
    End Property

#End Region

#Region " IDisposable Implementation "

    Private disposed As Boolean = False

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        ' This keeps the finalizer from running after an explicit Dispose.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Overridable hook that does no work here. InputManager overrides it to clear its
    ''' bindings.
    ''' </summary>
    Public Overridable Sub Cleanup()

    End Sub

    ''' <summary>
    ''' Runs Cleanup and disposes the keyboard and mouse devices. Later calls do nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed AndAlso disposing Then
            Me.Cleanup()
            If Me.mobjKB IsNot Nothing Then Me.mobjKB.Dispose()
            If Me.mobjMouse IsNot Nothing Then Me.mobjMouse.Dispose()
            Me.mobjKB = Nothing
            Me.mobjMouse = Nothing
        End If
        Me.disposed = True
    End Sub

#End Region

End Class
