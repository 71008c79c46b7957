''' <summary>
''' Defines a viewport's placement and size, its MinZ to MaxZ depth range, and the Scene and Camera
''' it pairs.
''' </summary>
Public Interface IViewport
    Property MaxZ() As Single
    Property MinZ() As Single
    Property Left() As Integer
    Property Top() As Integer
    Property Width() As Integer
    Property Height() As Integer
    Property Scene() As Scene
    Property Camera() As Camera
End Interface
