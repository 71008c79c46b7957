''' <summary>
''' A collision sphere placed at a centre in space.
''' </summary>
Public Interface ICollisionSphere3D
    Inherits ICollisionSphere
    ''' <summary>
    ''' GetBounds reads X, Y and Z as the centre only when this sphere is the shape being collided
    ''' with; for a moving sphere, CheckForCollision uses the start point it is given instead.
    ''' </summary>
    Event BeforeXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property X() As Single
    Event BeforeYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property Y() As Single
    Event BeforeZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property Z() As Single
End Interface
