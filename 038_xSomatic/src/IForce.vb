' Defines a force as one vector plus its X, Y and Z parts, each with a Before event that carries
' the old and new values and an After event that carries the result. xSomatic.AddToSimulation puts
' any object that implements it into the engine's force list.
Imports CommonBaseTypes
Imports CommonEventArgs

Public Interface IForce
    Event BeforeXForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterXForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property XForce() As Single

    Event BeforeYForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterYForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property YForce() As Single

    Event BeforeZForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)
    Event AfterZForceChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)
    Property ZForce() As Single

    Event BeforeForceChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorChangeEventArgs)
    Event AfterForceChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorEventArgs)
    ''' <summary>
    ''' Each simulation step in xSomatic reads Force once per queued body, scaled by that body's
    ''' Weight and the elapsed time.
    ''' </summary>
    Property Force() As Vector
End Interface
