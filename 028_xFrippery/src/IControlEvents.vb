''' <summary>
''' InputHandler implements these events. Its mouse events carry coordinates relative to the element
''' under the pointer, and its key events carry no position.
''' </summary>
Public Interface IControlEvents

#Region " API "

    Event Click(ByVal sender As Object, ByVal e As MouseEventArgs)
    Event MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    Event MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    Event MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

    Event KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
    Event KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    Event KeyPressed(ByVal sender As Object, ByVal e As KeyPressEventArgs) 'Had to change this name as KeyPress is a nasty name clash, dude.

#End Region

End Interface
