' Shows the key bound to each action and the name of one active action each frame, with action
' state read from a HandleKB(Of Actions) object attached to the form. DoInit creates that binder
' over the form, binds five actions to Windows Forms keys and leaves UnboundAction without a key.
' Run reads every binding and the action states on each frame, and DoCleanUp disposes the binder
' before shutting the keyboard down. Escape ends the loop through the Quit action, and a click
' closes the form.
Imports DXTTesterExt
Imports DXTools
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.DirectInput

'This example demonstrates a simpler way of creating a simple action mapping table when using keyboard events.
Public Class SimpleKBEventAM : Inherits BaseExample : Implements IExample
    'KeyBind object to map keyboard actions to game actions.
    Private mobjKeyBinds As HandleKB(Of Actions)
    ' Enum used for example
    Enum Actions
        Jump
        Kick
        Fire
        Duck
        Quit
        ''' <summary>
        ''' Left unbound in DoInit, so the listing in Run also shows how an action without a key is
        ''' reported.
        ''' </summary>
        UnboundAction
    End Enum

    Public Sub Run() Implements IExample.Run
        DoInit()
        Do While mobjForm.Created
            Dim dblPressedKeys() As Key = Nothing
            Dim strMsg As String
            GetPressedKBKeys("KB", dblPressedKeys)

            strMsg = vbCrLf & "Key assignments: " & vbCrLf
            ' Counting from 0 to 5 covers all six members, so adding an action means raising this
            ' bound.
            For i As Actions = 0 To 5
                strMsg &= i.ToString & " -> " & mobjKeyBinds.GetKeyBind(i).ToString & vbCrLf
            Next
            strMsg &= vbCrLf
            ' The ElseIf chain reports only the first active action in the order Jump, Kick, Fire,
            ' Duck, Quit; holding UpArrow and Escape together shows Jump and keeps the loop
            ' running.
            If mobjKeyBinds.GeyState(Actions.Jump) Then
                strMsg &= Actions.GetValues(GetType(Actions)).GetValue(0).ToString & " " 'Jump
            ElseIf mobjKeyBinds.GeyState(Actions.Kick) Then
                strMsg &= Actions.GetValues(GetType(Actions)).GetValue(1).ToString & " " 'Kick
            ElseIf mobjKeyBinds.GeyState(Actions.Fire) Then
                strMsg &= Actions.GetValues(GetType(Actions)).GetValue(2).ToString & " " 'Fire
            ElseIf mobjKeyBinds.GeyState(Actions.Duck) Then
                strMsg &= Actions.GetValues(GetType(Actions)).GetValue(3).ToString & " " 'Duck
            ElseIf mobjKeyBinds.GeyState(Actions.Quit) Then
                ' Leaves the loop while the form still exists, so DoCleanUp runs with mobjForm set
                ' and can detach the click handler.
                Exit Do
            End If
            
            Graphics.BeginScene()
            DrawingHelpers.DrawText("Click or press escape to exit..." & strMsg, 50, 50)
            Graphics.EndScene()
            System.Windows.Forms.Application.DoEvents()
        Loop
        DoCleanUp()
    End Sub

    Protected Overrides Sub DoCleanUp()
        ' The binder is disposed and released before the keyboard is shut down.
        mobjKeyBinds.Dispose()
        mobjKeyBinds = Nothing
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
        'Here lies the advantage of this algorithm == CLEANER :>)
        mobjKeyBinds = New HandleKB(Of Actions)(mobjForm) 'Create a KeyBind instance
        ' Bindings take Windows Forms Keys values, not the DirectInput Key values returned by
        ' GetPressedKBKeys.
        mobjKeyBinds.Bind(Actions.Jump, Keys.Up)
        mobjKeyBinds.Bind(Actions.Kick, Keys.K)
        mobjKeyBinds.Bind(Actions.Fire, Keys.Space)
        mobjKeyBinds.Bind(Actions.Duck, Keys.Down)
        mobjKeyBinds.Bind(Actions.Quit, Keys.Escape)
        mobjKeyBinds.Unbind(Actions.UnboundAction)
    End Sub

    ''' <summary>
    ''' A click anywhere on the form closes it, which ends Run's loop through mobjForm.Created.
    ''' </summary>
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
        Return "Simplified Action Mapping using control KeyUp/KeyDown events"
    End Function
#End Region
End Class
