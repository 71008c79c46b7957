Imports DXTTesterExt
Imports DXTools
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectInput

'This example demonstrates how to create a simple action-mapping table by reading the pressed keys
'of a DirectInput keyboard device and comparing them with the keys bound to each action.
Public Class SimpleDIKBAM : Inherits BaseExample : Implements IExample
    'Holds true key bindings
    Private mobjKeys(4) As Key
    ' Enum used 
    Enum Actions
        ''' <summary>
        ''' The member values 0 to 4 double as indices into mobjKeys and into Enum.GetValues, so
        ''' this order fixes both.
        ''' </summary>
        Jump
        Kick
        Fire
        Duck
        Quit
    End Enum
    'The device in use for this example, this is arbitrary for this example, it can be any device supported by DirectInput
    Private mobjKB As DirectInput.Device

    Public Sub Run() Implements IExample.Run
        DoInit()
        Do While mobjForm.Created
            Dim dblDevKeys() As Key = Nothing
            Dim strMsg As String
            'Get mapped device actions
            dblDevKeys = mobjKB.GetPressedKeys()

            'Lets build the message to display
            strMsg = vbCrLf & "Key assignments: " & vbCrLf
            'List which actions are to be handled and to which keys they have been mapped
            For i As Integer = 0 To mobjKeys.Length - 1
                ' Enum.GetValues returns the members in value order, so GetValue(i) is the action
                ' whose binding sits in mobjKeys(i).
                strMsg &= CType(Actions.GetValues(GetType(Actions)).GetValue(i), Actions).ToString & " -> " & mobjKeys(i).ToString & vbCrLf
            Next
            strMsg &= vbCrLf
            'Now that we have all the mapped key actions, lets find only what keys were pressed
            For Each iKey As Key In dblDevKeys
                ' Every pressed key is checked, so several actions can be listed in one frame.
                ' Keys bound to no action are ignored.
                If iKey = mobjKeys(Actions.Jump) Then
                    strMsg &= Actions.GetValues(GetType(Actions)).GetValue(0).ToString & " " 'Jump
                ElseIf iKey = mobjKeys(Actions.Kick) Then
                    strMsg &= Actions.GetValues(GetType(Actions)).GetValue(1).ToString & " " 'Kick
                ElseIf iKey = mobjKeys(Actions.Fire) Then
                    strMsg &= Actions.GetValues(GetType(Actions)).GetValue(2).ToString & " " 'Fire
                ElseIf iKey = mobjKeys(Actions.Duck) Then
                    strMsg &= Actions.GetValues(GetType(Actions)).GetValue(3).ToString & " " 'Duck
                ElseIf iKey = mobjKeys(Actions.Quit) Then
                    ' Escape leaves the loop before the frame is drawn and goes straight to
                    ' DoCleanUp, whether or not the form has closed.
                    Exit Do
                End If
            Next
            Graphics.BeginScene()
            DrawingHelpers.DrawText("Click or press escape to exit..." & strMsg, 50, 50)
            Graphics.EndScene()
            System.Windows.Forms.Application.DoEvents()
        Loop
        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' The device is unacquired before it is disposed. After this, mobjKB is not read again.
        mobjKB.Unacquire()
        mobjKB.Dispose()
        mobjKB = Nothing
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
        'Lets setup actions needed for our game.
        'Create keyboard
        mobjKB = New DirectInput.Device(SystemGuid.Keyboard)
        ' The cooperative level is set before Acquire, since DirectInput does not allow changing
        ' it while the device is acquired. NonExclusive with Background reads the keyboard even
        ' when the window lacks focus.
        mobjKB.SetCooperativeLevel(mobjForm, CooperativeLevelFlags.NonExclusive Or CooperativeLevelFlags.Background)
        'Acquire the device, this allows information to be acquired from the device
        mobjKB.Acquire()
        ' Bindings are stored by Actions value, so changing a key here changes both the listing
        ' and the matching in Run.
        mobjKeys(Actions.Jump) = Key.UpArrow 'Jump
        mobjKeys(Actions.Kick) = Key.K 'Kick
        mobjKeys(Actions.Fire) = Key.Space 'Fire
        mobjKeys(Actions.Duck) = Key.DownArrow 'Duck
        mobjKeys(Actions.Quit) = Key.Escape 'Quit

    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

#Region "IExample Members"
    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates a simpler way of doing action mapping rather then using direct inputs actions mapping features."
    End Function
    Public Function GetImage() As System.Drawing.Image Implements IExample.GetImage
        Return New System.Drawing.Bitmap(Me.GetType(), "SimpleAM.png")
    End Function
    Public Function GetName() As String Implements IExample.GetName
        Return "Simplified Action Mapping using DirectInput device"
    End Function
#End Region
End Class
