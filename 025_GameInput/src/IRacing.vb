' Contract for a racing control scheme that pairs each of its four events with a DirectInput Key
' property of the same action name.
Imports Microsoft.DirectX.DirectInput
Public Interface IRacing
    Event Accelerate(ByVal sender As Object, ByVal e As EventArgs)
    Event Break(ByVal sender As Object, ByVal e As EventArgs)
    Event TurnLeft(ByVal sender As Object, ByVal e As EventArgs)
    Event TurnRight(ByVal sender As Object, ByVal e As EventArgs)
    Property AccelerateKey() As Key
    Property BreakKey() As Key
    Property TurnLeftKey() As Key
    Property TurnRightKey() As Key
End Interface
