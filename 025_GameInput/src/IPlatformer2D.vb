' Contract for a 2D platformer control scheme that pairs each of its three events with a
' DirectInput Key property for the same action.
Imports Microsoft.DirectX.DirectInput
Public Interface IPlatformer2D
    Event Jump(ByVal sender As Object, ByVal e As EventArgs)
    Event MoveLeft(ByVal sender As Object, ByVal e As EventArgs)
    Event MoveRight(ByVal sender As Object, ByVal e As EventArgs)
    Property JumpKey() As Key
    Property MoveLeftKey() As Key
    Property MoveRightKey() As Key
End Interface
