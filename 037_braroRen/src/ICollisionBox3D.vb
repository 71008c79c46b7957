''' <summary>
''' An axis-aligned collision box held in absolute coordinates.
''' </summary>
Public Interface ICollisionBox3D
    Inherits ICollision
    ''' <summary>
    ''' CheckForCollision takes MinX to MaxX, MinY to MaxY and MinZ to MaxZ straight as the box's
    ''' extents, and it does so for the mover too: for a moving box, the start point it is passed is
    ''' ignored and the move is added to these values.
    ''' </summary>
    Event BeforeMinXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterMinXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property MinX() As Single
    Event BeforeMinYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterMinYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property MinY() As Single
    Event BeforeMinZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterMinZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property MinZ() As Single
    ''' <summary>
    ''' The overlap test and the choice of near and far face compare each Min with the matching Max,
    ''' so they assume Min is not above Max on that axis.
    ''' </summary>
    Event BeforeMaxXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterMaxXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property MaxX() As Single
    Event BeforeMaxYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterMaxYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property MaxY() As Single
    Event BeforeMaxZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterMaxZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property MaxZ() As Single
End Interface
