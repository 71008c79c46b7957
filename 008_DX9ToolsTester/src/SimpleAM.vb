Imports DXTools
Imports DXTTesterExt

Imports DX = Microsoft.DirectX
Public Class SimpleAM
    Inherits BaseExample
    Implements IExample
    'Define our actions using an enumeration. Then we don't have to concern 
    'ourselves with their actual numeric representation.  The point is, we 
    'need to assign each action to a key that can be checked from a device.
    Enum Actions
        ''' <summary>
        ''' Each value is an index into mobjKeys. mobjKeys(4) holds exactly indices 0 to 4, so a
        ''' new action needs a larger array.
        ''' </summary>
        Jump
        Kick
        Fire
        Duck
        Quit
        'You can add more actions if you want to.
    End Enum

    'Create our array of key values.  Each Action has an array index that
    'maps to the appropriate Key Value
#Region " Fields "
    ''' <summary>
    ''' The index is the Actions value and the element is the key bound to it.
    ''' </summary>
    Dim mobjKeys(4) As Microsoft.DirectX.DirectInput.Key

#End Region
#Region " Public Methods "
    Public Sub Run() Implements IExample.Run
        DoInit()

        Dim Str As String
        While mobjForm.Created
            ' Declared with an initializer inside the loop, so it is reset to Nothing on every
            ' pass.
            Dim pressed() As Microsoft.DirectX.DirectInput.Key = Nothing

            'The goal is that now we can adjust the keys used simply by changing
            'the code in the Key values.  Our logic remains the same.
            'This is what is meant when the statement is made that Action Mapping
            'easily allows us to reassign keys, buttons, etc.
            Keyboard.GetPressedKBKeys("KB", pressed)

            'To prevent making assumptions about the debugging environment
            'Use an output string and then show the Msg
            'keystrokes.
            Str = vbNewLine & "Key assignments: " & vbNewLine
            ' Lists every binding by casting the index back to Actions, so the list follows
            ' the array length.
            For I As Integer = 0 To mobjKeys.Length - 1
                'Every Key corresponds to an Action
                Str &= CType(I, Actions).ToString & " -> " & mobjKeys(I).ToString & vbNewLine
            Next I
            Str &= vbNewLine

            ' A key reports only the first action bound to it. Quit leaves the loop at once
            ' and skips this frame's drawing, but cleanup still runs after the loop.
            For Each val As Microsoft.DirectX.DirectInput.Key In pressed
                If val = mobjKeys(Actions.Jump) Then
                    Str &= Actions.Jump.ToString & " "
                ElseIf val = mobjKeys(Actions.Kick) Then
                    Str &= Actions.Kick.ToString & " "
                ElseIf val = mobjKeys(Actions.Fire) Then
                    Str &= Actions.Fire.ToString & " "
                ElseIf val = mobjKeys(Actions.Duck) Then
                    Str &= Actions.Duck.ToString & " "
                ElseIf val = mobjKeys(Actions.Quit) Then
                    Exit While
                End If
            Next

            'Start Scene
            Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

            DrawingHelpers.DrawText("Click or press escape to exit..." & Str, 50, 50)

            'End Scene
            Graphics.EndScene(True, DX.Direct3D.Filter.None, -1)
            Windows.Forms.Application.DoEvents()
        End While

        DoCleanUp()

    End Sub
#Region " Private methods "
    Protected Overrides Sub DoCleanUp()
        ' Releases the keyboard before the base cleanup. The form check lets cleanup run when
        ' there is no form.
        Keyboard.ShutDownKeyboard()
        If Not mobjForm Is Nothing Then RemoveHandler mobjForm.Click, AddressOf Me.Form_Click
        MyBase.DoCleanUp()
    End Sub
    Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DX.Direct3D.DepthFormat = DX.Direct3D.DepthFormat.D16)
        ' The arguments are ignored; the device is always windowed, hardware and D16. The
        ' keyboard is set non-exclusive and background, so keys are read even while the form
        ' lacks focus.
        MyBase.DoInit(True, False, DX.Direct3D.DepthFormat.D16)

        mobjForm.Text = GetName() & " Example" 'Set The form's title

        AddHandler mobjForm.Click, AddressOf Me.Form_Click

        'Build the KB object
        Keyboard.InitKeyboard("KB", True)

        'Set the CooperativeLevel before Acquiring KB object
        Keyboard.SetKBCooperativeLevel(mobjForm, DX.DirectInput.CooperativeLevelFlags.NonExclusive Or DX.DirectInput.CooperativeLevelFlags.Background)

        'Get access.
        Keyboard.AcquireKeyboard()

        'Now set which keys are used to get input events
        '
        'Jump is assigned to the Up Arrow key
        mobjKeys(Actions.Jump) = DX.DirectInput.Key.UpArrow

        'Kick is assigned to the K key
        mobjKeys(Actions.Kick) = DX.DirectInput.Key.K

        'Shoot is assigned to the space bar
        mobjKeys(Actions.Fire) = DX.DirectInput.Key.Space

        'Duck is assigned to the Down Arrow key
        mobjKeys(Actions.Duck) = DX.DirectInput.Key.DownArrow

        'Quit is assigned to the Escape key
        mobjKeys(Actions.Quit) = DX.DirectInput.Key.Escape

    End Sub

#End Region
#Region " Events "
    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mobjForm.Close()
    End Sub

#End Region
#End Region

    Public Function GetName() As String Implements IExample.GetName
        Return "Simplified Action Mapping"
    End Function

    Public Function GetImage() As Image Implements IExample.GetImage
        Return New Bitmap(Me.GetType, "SimpleAM.png")
    End Function

    Public Function GetDescription() As String Implements IExample.GetDescription
        Return "Demonstrates a simpler way of doing action mapping rather then using direct inputs actions mapping features."
    End Function

End Class
