' Describes what a simulated body exposes to xSomatic: position, velocity and weight, plus axis,
' acceleration and velocity bounds. Most of these come both as a Vector and as three Single parts,
' each with a Before and an After event. In one step xSomatic.DoSimulation adds every force's
' Force times Weight times the elapsed time to Velocity. It plans Position plus Velocity, lets the
' collision pass keep the body in place instead, and then assigns Position. When Run is
' asynchronous, all of these reads and writes happen on the BackgroundWorker thread, not the
' caller's.
Imports CommonBaseTypes
Imports CommonEventArgs

''' <summary>
''' Handles physical simulations.
''' </summary>
''' <remarks>
''' All objects in the physical world must implemnts this class.
''' </remarks>
<CLSCompliant(True)> _
Public Interface IPhisics

    ''' <summary>
    ''' Occurs before the Position of an object has been changed.
    ''' </summary>
    ''' <param name="sender">The object Position that has changed.</param>
    ''' <param name="e">Old and new Position of the object.</param>
    ''' <remarks>
    ''' If you are in a multithread and your application is synchronized, you must ensure that the whole synchronization code runs completely either inside this event or AfterXPositionChanged or AfterYPositionChanged, or AfterZPositionChanged, because the <see cref="xSomatic">xSomatic engine</see> associated to this object will not carry on its engine until this event ends.
    ''' </remarks>
    Event BeforePositionChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorChangeEventArgs)

    ''' <summary>
    ''' The per-component Before events get SingleChangeEventArgs with old and new values. In
    ''' xSomatic's Skip setter the same style of argument lets a handler set Cancel to drop the
    ''' change, or change NewValue to store another value.
    ''' </summary>
    Event BeforeXPositionChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeYPositionChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeZPositionChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    ''' <summary>
    ''' UpdatePositions assigns Position to each body in queue order, after all collision tests are
    ''' done. An AfterPositionChange handler on one body therefore sees bodies later in the queue
    ''' still at their previous positions.
    ''' </summary>
    Event AfterPositionChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorEventArgs)

    Event AfterXPositionChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterYPositionChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterZPositionChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    ''' <summary>
    ''' The engine reads Position to plan the move and again for X, Y and Z in the collision test.
    ''' With no elapsed-time factor, Position (1,2,3) and Velocity (0,1,0) plan (1,3,3). A refused
    ''' move still writes the unchanged Position back through this setter.
    ''' </summary>
    Property Position() As CommonBaseTypes.Vector
    ''' <summary>
    ''' xSomatic reads the components through the Position vector's X, Y and Z rather than through
    ''' these properties.
    ''' </summary>
    Property XPosition() As Single
    Property YPosition() As Single
    Property ZPosition() As Single


    Event BeforeXAxisChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeYAxisChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeZAxisChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeAxisChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorChangeEventArgs)

    Event AfterXAxisChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterYAxisChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterZAxisChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterAxisChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorEventArgs)

    ''' <summary>
    ''' The step shown in xSomatic neither reads nor writes Axis or its components.
    ''' </summary>
    Property Axis() As CommonBaseTypes.Vector
    Property XAxis() As Single
    Property YAxis() As Single
    Property ZAxis() As Single


    Event BeforeXAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeYAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeZAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeAccelerationChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorChangeEventArgs)

    Event AfterXAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterYAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterZAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterAccelerationChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorEventArgs)

    ''' <summary>
    ''' DoSimulation changes Velocity straight from Force, Weight and elapsed time, without reading
    ''' Acceleration.
    ''' </summary>
    Property Acceleration() As CommonBaseTypes.Vector
    Property XAcceleration() As Single
    Property YAcceleration() As Single
    Property ZAcceleration() As Single


    Event BeforeMaxXAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMaxYAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMaxZAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMaxAccelerationChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorChangeEventArgs)

    Event AfterMaxXAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMaxYAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMaxZAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMaxAccelerationChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorEventArgs)

    ''' <summary>
    ''' The engine step does not consult MaxAcceleration or MinAcceleration.
    ''' </summary>
    Property MaxAcceleration() As CommonBaseTypes.Vector
    Property MaxXAcceleration() As Single
    Property MaxYAcceleration() As Single
    Property MaxZAcceleration() As Single


    Event BeforeMinXAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMinYAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMinZAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMinAccelerationChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorChangeEventArgs)

    Event AfterMinXAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMinYAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMinZAccelerationChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMinAccelerationChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorEventArgs)

    Property MinAcceleration() As CommonBaseTypes.Vector
    Property MinXAcceleration() As Single
    Property MinYAcceleration() As Single
    Property MinZAcceleration() As Single


    ''' <summary>
    ''' Velocity events can fire several times in one step. Each force does a separate get and set
    ''' through +=, and a refused move sets Velocity once more. If a Before handler cancels one of
    ''' those sets, only that force's share is lost for the step.
    ''' </summary>
    Event BeforeXVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeYVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeZVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeVelocityChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorChangeEventArgs)

    Event AfterXVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterYVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterZVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterVelocityChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorEventArgs)

    ''' <summary>
    ''' Example with one force: Force (0,-1,0), Weight 2 and ElapsedTime 3 add (0,-6,0), so Velocity
    ''' (1,0,0) becomes (1,-6,0). The planned position is then Position plus (1,-6,0). If the
    ''' collision pass refuses the move, Velocity is set to an unassigned Vector.
    ''' </summary>
    Property Velocity() As CommonBaseTypes.Vector
    Property XVelocity() As Single
    Property YVelocity() As Single
    Property ZVelocity() As Single


    Event BeforeMaxXVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMaxYVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMaxZVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMaxVelocityChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorChangeEventArgs)

    Event AfterMaxXVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMaxYVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMaxZVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMaxVelocityChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorEventArgs)

    ''' <summary>
    ''' DoSimulation adds to Velocity without checking it against MaxVelocity.
    ''' </summary>
    Property MaxVelocity() As CommonBaseTypes.Vector
    Property MaxXVelocity() As Single
    Property MaxYVelocity() As Single
    Property MaxZVelocity() As Single


    Event BeforeMinXVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMinYVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMinZVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event BeforeMinVelocityChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorChangeEventArgs)

    Event AfterMinXVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMinYVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMinZVelocityChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    Event AfterMinVelocityChange(ByVal sender As Object, ByVal e As CommonBaseTypes.VectorEventArgs)

    ''' <summary>
    ''' DoSimulation adds to Velocity without checking it against MinVelocity.
    ''' </summary>
    Property MinVelocity() As CommonBaseTypes.Vector
    Property MinXVelocity() As Single
    Property MinYVelocity() As Single
    Property MinZVelocity() As Single


    ''' <summary>
    ''' Weight changes raise these events. The engine only reads Weight during a step, so the step
    ''' itself raises neither of them.
    ''' </summary>
    Event BeforeWeightChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs)

    Event AfterWeightChange(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs)

    ''' <summary>
    ''' Weight multiplies every force's contribution to Velocity rather than dividing it. With
    ''' Weight 2, a body gains twice the velocity change a body with Weight 1 gains from the same
    ''' force. With Weight 0, forces leave its Velocity unchanged.
    ''' </summary>
    Property Weight() As Single

End Interface
