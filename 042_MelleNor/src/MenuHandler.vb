' Routes the input that the base plugin re-raises to the menu on top of the engine's menu stack.
' Each mouse and key handler drops the event while the engine console is visible or the stack is
' empty. Otherwise it passes the top menu and the event to the stack's matching Do method.
' Connecting and disconnecting are left to the base class.
Imports xFrippery

Public Class MenuHandler
    Inherits MelleNor.GetStandardInput

    #Region " Mouse Events "
    Private Sub MenuHandler_MouseDown(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs) Handles MyBase.MouseDown
        Dim mnuStack As MenuStack

        ' The console check comes before the stack is read, so no menu sees mouse-down input while
        ' the console is shown; every handler below begins the same way.
        If mobjEngine.Console.IsVisible Then Return

        mnuStack = mobjEngine.MenuStack

        ' Keeps Peek off an empty stack; with no menu pushed the event is simply dropped, as in
        ' the other handlers.
        If mnuStack.Count = 0 Then
            Return
        End If

        mnuStack.DoMouseDown(mnuStack.Peek(), e)
        mnuStack = Nothing

    End Sub
    Private Sub MenuHandler_MouseMove(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs) Handles MyBase.MouseMove
        Dim mnuStack As MenuStack

        If mobjEngine.Console.IsVisible Then Return
        mnuStack = mobjEngine.MenuStack

        If mnuStack.Count = 0 Then
            Return
        End If

        mnuStack.DoMouseMove(mnuStack.Peek(), e)
        mnuStack = Nothing

    End Sub
    Private Sub MenuHandler_MouseUp(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs) Handles MyBase.MouseUp
        Dim mnuStack As MenuStack

        If mobjEngine.Console.IsVisible Then Return
        mnuStack = mobjEngine.MenuStack

        If mnuStack.Count = 0 Then
            Return
        End If

        mnuStack.DoMouseUp(mnuStack.Peek(), e)
        mnuStack = Nothing

    End Sub

    Private Sub MenuHandler_Click(ByVal sender As Object, ByVal e As xFrippery.MouseEventArgs) Handles MyBase.Click
        Dim mnuStack As MenuStack

        If mobjEngine.Console.IsVisible Then Return
        mnuStack = mobjEngine.MenuStack

        If mnuStack.Count = 0 Then
            Return
        End If

        ' Unlike the other handlers, Click passes only the control carried in the event arguments,
        ' not the whole arguments object.
        mnuStack.DoClick(mnuStack.Peek(), e.Control)
        mnuStack = Nothing

    End Sub

    #End Region
    #Region " Key Events "

    Private Sub MenuHandler_KeyDown(ByVal sender As Object, ByVal e As xFrippery.KeyEventArgs) Handles MyBase.KeyDown
        Dim mnuStack As MenuStack

        If mobjEngine.Console.IsVisible Then Return
        mnuStack = mobjEngine.MenuStack

        If mnuStack.Count = 0 Then
            Return
        End If

        mnuStack.DoKeyDown(mnuStack.Peek(), e)
        mnuStack = Nothing

    End Sub

    Private Sub MenuHandler_KeyPressed(ByVal sender As Object, ByVal e As xFrippery.KeyPressEventArgs) Handles MyBase.KeyPressed
        Dim mnuStack As MenuStack

        If mobjEngine.Console.IsVisible Then Return
        mnuStack = mobjEngine.MenuStack

        If mnuStack.Count = 0 Then
            Return
        End If

        mnuStack.DoKeyPressed(mnuStack.Peek(), e)
        mnuStack = Nothing

    End Sub

    Private Sub MenuHandler_KeyUp(ByVal sender As Object, ByVal e As xFrippery.KeyEventArgs) Handles MyBase.KeyUp
        Dim mnuStack As MenuStack

        If mobjEngine.Console.IsVisible Then Return
        mnuStack = mobjEngine.MenuStack

        If mnuStack.Count = 0 Then
            Return
        End If

        mnuStack.DoKeyUp(mnuStack.Peek(), e)
        mnuStack = Nothing

    End Sub

    #End Region
    #Region " Control "


    ''' <summary>
    ''' The base class handles ControlChanged too and also leaves mobjControl on the new control, so
    ''' the result is the same whichever handler runs first.
    ''' </summary>
    Private Sub OnControlChanged(ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control) Handles mobjEngine.ControlChanged
        Me.mobjControl = NewValue
    End Sub


    #End Region
    #Region " IDataHandler "


    ''' <summary>
    ''' Adds nothing to the base connection; the routing above depends only on the events the base
    ''' raises, which begin once the base has built its input handler.
    ''' </summary>
    Public Overrides Sub OnConnect(ByVal Engine As MelleNor.ZiderGameEngine)

        MyBase.OnConnect(Engine)

    End Sub

    Public Overrides Sub OnDisconnect()

        MyBase.OnDisconnect()

    End Sub


    #End Region

End Class
