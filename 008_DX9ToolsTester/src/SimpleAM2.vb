' Renders a per-frame list of active actions by polling the "KB" keyboard, matching pressed keys
' against five action bindings, and firing a down or up delegate only when a binding changes
' state. DoInit must run first, because it acquires the keyboard and fills mobjKeys, which Run,
' HandleKeyStates and DoCleanUp all rely on. Down callbacks write an action name into the mstrMsgs
' slot matching the action's enum value, and up callbacks blank it. The Escape callback closes the
' form, which ends Run's loop and leads to cleanup.
Imports DXTTesterExt
Imports DXTools
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectInput

'This example demonstrates an alternative for doing simple action mapping using delegate callbacks.
Public Class SimpleAM2 : Inherits BaseExample : Implements IExample
    ''' <summary>
    ''' One display slot per action, indexed by the Actions value from 0 to 4; empty slots still add
    ''' a separator when joined.
    ''' </summary>
    Private mstrMsgs(4) As String
    ''' <summary>
    ''' Keyed by the Integer value of each Actions member, so Run and HandleKeyStates can look up
    ''' bindings with plain loop indices 0 to 4.
    ''' </summary>
    Private mobjKeys As Dictionary(Of Integer, AMKey)


    Enum Actions
        Jump
        Kick
        Fire
        Duck
        Quit
    End Enum

    ''' <summary>
    ''' Pressed holds the key's state from the previous poll, so callbacks fire on transitions
    ''' rather than on every frame.
    ''' </summary>
    Public Class AMKey
        Public Delegate Sub KeyDown()
        Public Delegate Sub KeyUp()
        Public Key As Key
        Public KeyDownCB As KeyDown
        Public KeyUpCB As KeyUp
        Public Pressed As Boolean

        Public Sub New(ByVal Key As Key, ByVal Down As KeyDown, ByVal Up As KeyUp)
            Me.Key = Key
            KeyDownCB = Down
            KeyUpCB = Up
        End Sub
    End Class

    Public Sub Run() Implements IExample.Run
        DoInit()
        Do While mobjForm.Created
            Dim dblPressedKeys() As Key = Nothing
            ' Reset every frame so an action counts as held only if its key appears in this poll.
            Dim blnKeys() As Boolean = {False, False, False, False, False}
            Dim strMsg As String
            strMsg = vbCrLf & "Key assignments: " & vbCrLf
            strMsg &= String.Join(" ", mstrMsgs)
            ' The message is drawn before polling, so a key change shows up on the following
            ' frame.
            Graphics.BeginScene()
            DrawingHelpers.DrawText("Click or press escape to exit..." & strMsg, 50, 50)
            Graphics.EndScene()
            GetPressedKBKeys("KB", dblPressedKeys)
            For x As Integer = 0 To dblPressedKeys.Length - 1 'Go through keys
                For i As Integer = 0 To 4 'Compare with mapped keys
                    If dblPressedKeys(x) = mobjKeys(i).Key Then blnKeys(i) = True
                Next
            Next
            ' Every action is visited, including released ones, so that up callbacks can fire.
            For x As Integer = 0 To 4
                HandleKeyStates(x, blnKeys(x))
            Next
            System.Windows.Forms.Application.DoEvents()
        Loop
        DoCleanUp()
    End Sub

    ''' <summary>
    ''' Example: UpArrow held for three polls and then released calls JumpKeyDown on the first poll,
    ''' does nothing on the next two, and calls JumpKeyUp on the release poll.
    ''' </summary>
    Private Sub HandleKeyStates(ByVal Action As Integer, ByVal KeyState As Boolean)
        If KeyState = True Then
            If mobjKeys(Action).Pressed Then Exit Sub
            mobjKeys(Action).Pressed = True
            ' A binding may pass Nothing for either delegate, as Quit does for its up callback, so
            ' each call is guarded.
            If mobjKeys(Action).KeyDownCB IsNot Nothing Then mobjKeys(Action).KeyDownCB()
        Else
            If mobjKeys(Action).Pressed Then
                mobjKeys(Action).Pressed = False
                If mobjKeys(Action).KeyUpCB IsNot Nothing Then mobjKeys(Action).KeyUpCB()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Bindings are dropped before the keyboard is shut down, and the click handler is detached
    ''' before base cleanup runs.
    ''' </summary>
    Protected Overrides Sub DoCleanUp()
        mobjKeys.Clear()
        mobjKeys = Nothing
        ShutDownKeyboard()
        If mobjForm IsNot Nothing Then RemoveHandler mobjForm.Click, AddressOf Form_Click
        MyBase.DoCleanUp()
    End Sub

    Protected Overrides Sub DoInit( _
   Optional ByVal Windowed As Boolean = True, _
   Optional ByVal Software As Boolean = False, _
   Optional ByVal Depth As DepthFormat = DepthFormat.D16)
        MyBase.DoInit()
        mobjForm.Text = GetName() & " Example"

        AddHandler mobjForm.Click, AddressOf Form_Click

        ' The keyboard is registered under the name "KB", which Run also passes to
        ' GetPressedKBKeys; non-exclusive background mode lets it be read while the window lacks
        ' focus.
        InitKeyboard("KB", True)
        SetKBCooperativeLevel(mobjForm, CooperativeLevelFlags.NonExclusive Or CooperativeLevelFlags.Background)
        AcquireKeyboard("KB")
        mobjKeys = New Dictionary(Of Integer, AMKey)
        mobjKeys.Add(Actions.Jump, New AMKey(Key.UpArrow, AddressOf JumpKeyDown, AddressOf JumpKeyUp))
        mobjKeys.Add(Actions.Kick, New AMKey(Key.K, AddressOf KickKeyDown, AddressOf KickKeyUp))
        mobjKeys.Add(Actions.Fire, New AMKey(Key.Space, AddressOf FireKeyDown, AddressOf FireKeyUp))
        mobjKeys.Add(Actions.Duck, New AMKey(Key.DownArrow, AddressOf DuckKeyDown, AddressOf DuckKeyUp))
        ' Quit needs no up callback, because closing the form on key down already ends the loop.
        mobjKeys.Add(Actions.Quit, New AMKey(Key.Escape, AddressOf QuitKeyDown, Nothing))

    End Sub

    ''' <summary>
    ''' Each down and up pair writes or clears the mstrMsgs slot matching its action's enum value.
    ''' </summary>
    Private Sub JumpKeyDown()
        mstrMsgs(0) = "Jump"
    End Sub
    Private Sub JumpKeyUp()
        mstrMsgs(0) = String.Empty
    End Sub
    Private Sub KickKeyDown()
        mstrMsgs(1) = "Kick"
    End Sub
    Private Sub KickKeyUp()
        mstrMsgs(1) = String.Empty
    End Sub
    Private Sub FireKeyDown()
        mstrMsgs(2) = "Fire"
    End Sub
    Private Sub FireKeyUp()
        mstrMsgs(2) = String.Empty
    End Sub
    Private Sub DuckKeyDown()
        mstrMsgs(3) = "Duck"
    End Sub
    Private Sub DuckKeyUp()
        mstrMsgs(3) = String.Empty
    End Sub
    Private Sub QuitKeyDown()
        ' Closing the form makes mobjForm.Created false, so Run leaves its loop and calls
        ' DoCleanUp.
        mobjForm.Close()
    End Sub


    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

#Region "IExample Members"
    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates an alternative simpler way of doing action mapping using delegate callbacks."
    End Function
    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return New System.Drawing.Bitmap(Me.GetType(), "SimpleAM.png")
    End Function
    Public Function GetName() As String Implements IExample.GetName
        Return "Simplified Action Mapping Alternative"
    End Function
#End Region

End Class
