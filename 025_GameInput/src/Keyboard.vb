Option Explicit On
Option Strict On

Imports Microsoft.DirectX.DirectInput
Imports System.Windows.Forms
Imports System.Collections.Generic

#Region " Keyboard Class "
''' <summary>
''' Polling keyboard. Each successful Capture compares DirectInput's current state with the
''' stored states and raises per-key events and batch events.
''' </summary>
Public Class Keyboard
    Inherits BaseInput

    Protected Friend mobjState As KeyboardState
    Protected Friend mobjKeyStates As Dictionary(Of Key, Boolean)
    Protected Friend mobjPrevKeyStates As Dictionary(Of Key, Boolean)

    Private mobjKeysPressed As KeyList
    Private mobjKeysReleased As KeyList

#Region " Constructor "
    Sub New(ByVal Control As System.Windows.Forms.Control, ByVal Exclusive As Boolean, ByVal Foreground As Boolean)
        MyBase.New()

        mobjState = Nothing
        mobjControl = Control
        mblnExclusive = Exclusive
        mblnForeground = Foreground

        mobjKeysPressed = New KeyList
        mobjKeysReleased = New KeyList

        mobjKeyStates = New Dictionary(Of Key, Boolean)
        mobjPrevKeyStates = New Dictionary(Of Key, Boolean)

        'Initialize the keystates and previous states to false...
        Dim k As Key
        ' Both tables hold codes 1 through 237, the same range Capture walks. IsKeyPressed and
        ' WasKeyPressed throw KeyNotFoundException for a Key outside that range.
        For k = CType(1, Key) To CType(237, Key)
            mobjKeyStates.Add(k, False)
            mobjPrevKeyStates.Add(k, False)
        Next

        ' If the device cannot be created, FreeDirectInput runs before InputException is
        ' thrown.
        Try
            mobjDevice = New Device(SystemGuid.Keyboard)
        Catch
            FreeDirectInput()
            Throw New InputException("Could not create device.")
        End Try

        ' Flags are rebuilt from the Exclusive and Foreground settings stored above, before
        ' the first Acquire.
        RebuildFlags()

        ' A failed Acquire is ignored and construction still succeeds. Capture then returns
        ' False for as long as the state cannot be read.
        Try
            mobjDevice.Acquire()
        Catch Ex As Exception
        End Try
    End Sub
#End Region

#Region "IsKeyPressed"
    ' Summary: 
    '     Returns whether or not the parameter key is pressed or not.  Should only be
    '     called after Capture  has been called.
    Public Function IsKeyPressed(ByVal Key As Key) As Boolean
        If disposedValue Then Throw New ObjectDisposedException("Keyboard")

        Return mobjKeyStates(Key)
    End Function
#End Region

#Region "WasKeyPressed"
    ' Summary: 
    '     Returns whether or not the parameter key was pressed before the last Capture.
    Public Function WasKeyPressed(ByVal Key As Key) As Boolean
        If disposedValue Then Throw New ObjectDisposedException("Keyboard")

        Return mobjPrevKeyStates(Key)
    End Function
#End Region

#Region "KeysDownEventHandler"
    ' Delegate KeysDownEventHandler
    '
    ' Summary: 
    '     Raised when one or more keys are pressed.
    ' 
    ' Parameters:
    '   keys:
    '       A reference to the keys pressed.
    Public Delegate Sub KeysDownEventHandler(ByVal Keys As KeyList)
#End Region

#Region "KeysDown Event"
    ' Event KeysDown
    '
    ' Summary: 
    '     Raised when one or more keys are pressed.
    Public Event KeysDown As KeysDownEventHandler
#End Region

#Region "KeyPressedEventHandler"
    ' Delegate KeyPressedEventHandler 
    '
    ' Summary: 
    '     Raised when a specific key is pressed.
    ' 
    ' Parameters:
    '   key:
    '       A reference to the key in question.
    Public Delegate Sub KeyPressedEventHandler(ByVal Key As Key)
#End Region

#Region "KeyPressed Event"
    ' Event KeyPressed
    '
    ' Summary: 
    '     Raised when a specific key is pressed.
    Public Event KeyPressed As KeyPressedEventHandler
#End Region

#Region "KeysUpEventHandler"
    ' Delegate KeysUpEventHandlers
    '
    ' Summary: 
    '     Raised when one or more keys are released
    '
    ' Parameters:
    '   keys:
    '       A refrence to the keys released.
    Public Delegate Sub KeysUpEventHandler(ByVal Keys As KeyList)
#End Region

#Region "KeysUp Event"
    ' Event KeysUp 
    '
    ' Summary: 
    '     Raised when one or more keys are released
    Public Event KeysUp As KeysUpEventHandler
#End Region

#Region "KeyReleasedEventhandler"
    ' Delegate KeyReleasedEventHandler
    '
    ' Parameters: 
    '   Key:
    '       A refrence to the Key that was released
    Public Delegate Sub KeyReleasedEventHandler(ByVal Key As Key)
#End Region

#Region "KeyReleased Event"
    ' Event KeyReleased
    '
    ' Sumary: 
    '   Raised when a key has been release 
    Public Event KeyReleased As KeyReleasedEventHandler
#End Region

#Region "ClearKeyStates"
    ' Sub ClearKeyStates
    '
    ' Summary: 
    '     Sets every key's state to false. 
    Public Sub ClearKeyStates()
        Dim k As Key
        ' Loops over a copy of the keys because assigning values while enumerating the
        ' dictionary's own Keys collection would invalidate the enumerator.
        For Each k In New List(Of Key)(mobjKeyStates.Keys)
            mobjKeyStates(k) = False
            mobjPrevKeyStates(k) = False
        Next
    End Sub
#End Region

    Public Overrides Function Capture() As Boolean
        ' A disposed keyboard returns False instead of throwing.
        If disposedValue Then Return False
        If disposedValue Then Throw New ObjectDisposedException(Me.GetType.FullName)
        Dim cancel As Boolean = False
        ' A handler can set cancel to skip this poll. Key states, lists and events are then
        ' left untouched.
        RaiseBeforeCapture(cancel)
        If cancel Then RaiseCaptureCanceled() : Return False

        Dim State As KeyboardState = Nothing
        Try
            ' A failed read returns before the lists are cleared, so the key states and the
            ' lists from the last good poll are kept.
            State = mobjDevice.GetCurrentKeyboardState()
        Catch
            Return False
        End Try

        ' The same two KeyList instances are reused on every poll. Handlers that need the keys
        ' after the event must copy them, because the next Capture clears the lists.
        mobjKeysPressed.Clear()
        mobjKeysReleased.Clear()

        Dim k As Key
        For k = CType(1, Key) To CType(237, Key)
            If Not mobjKeyStates(k) AndAlso State(k) Then
                mobjKeysPressed.Add(k)
                Try
                    RaiseEvent KeyPressed(k)
                Catch
                End Try
            End If
            If mobjKeyStates(k) AndAlso Not State(k) Then
                mobjKeysReleased.Add(k)
                Try
                    RaiseEvent KeyReleased(k)
                Catch
                End Try
            End If
            ' After this shift, IsKeyPressed reports this poll and WasKeyPressed reports the
            ' poll before it.
            mobjPrevKeyStates(k) = mobjKeyStates(k)
            mobjKeyStates(k) = State(k)
        Next

        Try
            ' Batch events fire only after every key has been processed, so all KeyPressed and
            ' KeyReleased events come first. They are raised only when at least one key
            ' changed.
            If mobjKeysPressed.Count <> 0 Then RaiseEvent KeysDown(mobjKeysPressed)
        Catch
        End Try
        Try
            If mobjKeysReleased.Count <> 0 Then RaiseEvent KeysUp(mobjKeysReleased)
        Catch
        End Try

        RaiseAfterCapture()
        Return True
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        mobjKeyStates.Clear()
        mobjKeyStates = Nothing
        mobjPrevKeyStates.Clear()
        mobjPrevKeyStates = Nothing

        mobjKeysPressed.Clear()
        mobjKeysReleased.Clear()
        mobjKeysPressed = Nothing
        mobjKeysReleased = Nothing

    End Sub

End Class
#End Region
