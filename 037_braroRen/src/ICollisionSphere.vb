''' <summary>
''' A collision sphere's radius.
''' </summary>
Public Interface ICollisionSphere
    Inherits ICollision
    ''' <summary>
    ''' GetBounds widens the centre by Radius on every axis, so CheckForCollision tests a cube of
    ''' side twice Radius.
    ''' </summary>
    Event BeforeRadiusChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterRadiusChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property Radius() As Single
End Interface
