' Holds one object's motion state: position, velocity, acceleration, orientation axis and weight,
' plus lower and upper bounds for velocity and acceleration. Each vector quantity is exposed both
' as a whole Vector and as separate X, Y and Z Single components. Every setter runs the same
' sequence: it builds change args with the current and proposed value, raises a cancellable Before
' event, stores the value read back from the args, then raises an After event with the stored
' value. A vector property and its three component properties share one backing field, yet each
' raises only its own pair of events. This class only stores values and announces changes; it does
' not move Position by Velocity and does not keep values between the Min and Max bounds.
Imports System.Math
Imports braroRen.DirectXExtensions
Imports CommonBaseTypes
Imports CommonEventArgs


''' <summary>
''' Every property is Overridable, so a subclass that overrides a setter skips the Before/After
''' sequence unless it calls MyBase.
''' </summary>
<CLSCompliant(True)> Public Class PhisicsObject
  Implements IPhisics

#Region "Events"
  ''' <summary>
  ''' After events carry only the value now stored and fire only when the change was not cancelled.
  ''' Vector-valued After events belong to whole-vector setters and Single-valued ones to component
  ''' setters.
  ''' </summary>
  Public Event AfterMaxAccelerationChange(ByVal sender As Object, ByVal e As VectorEventArgs) Implements IPhisics.AfterMaxAccelerationChange
  Public Event AfterMaxXAccelerationChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMaxXAccelerationChange
  Public Event AfterMaxYAccelerationChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMaxYAccelerationChange
  Public Event AfterMaxZAccelerationChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMaxZAccelerationChange
  Public Event AfterMinAccelerationChange(ByVal sender As Object, ByVal e As VectorEventArgs) Implements IPhisics.AfterMinAccelerationChange
  Public Event AfterMinXAccelerationChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMinXAccelerationChange
  Public Event AfterMinYAccelerationChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMinYAccelerationChange
  Public Event AfterMinZAccelerationChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMinZAccelerationChange
  Public Event AfterAccelerationChange(ByVal sender As Object, ByVal e As VectorEventArgs) Implements IPhisics.AfterAccelerationChange
  Public Event AfterAxisChange(ByVal sender As Object, ByVal e As VectorEventArgs) Implements IPhisics.AfterAxisChange
  Public Event AfterMaxVelocityChange(ByVal sender As Object, ByVal e As VectorEventArgs) Implements IPhisics.AfterMaxVelocityChange
  Public Event AfterMaxXVelocityChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMaxXVelocityChange
  Public Event AfterMaxYVelocityChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMaxYVelocityChange
  Public Event AfterMaxZVelocityChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMaxZVelocityChange
  Public Event AfterMinVelocityChange(ByVal sender As Object, ByVal e As VectorEventArgs) Implements IPhisics.AfterMinVelocityChange
  Public Event AfterMinXVelocityChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMinXVelocityChange
  Public Event AfterMinYVelocityChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMinYVelocityChange
  Public Event AfterMinZVelocityChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterMinZVelocityChange
  Public Event AfterPositionChange(ByVal sender As Object, ByVal e As VectorEventArgs) Implements IPhisics.AfterPositionChange
  Public Event AfterVelocityChange(ByVal sender As Object, ByVal e As VectorEventArgs) Implements IPhisics.AfterVelocityChange
  Public Event AfterWeightChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterWeightChange
  Public Event AfterXAccelerationChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterXAccelerationChange
  Public Event AfterXAxisChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterXAxisChange
  Public Event AfterXPositionChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterXPositionChange
  Public Event AfterXVelocityChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterXVelocityChange
  Public Event AfterYAccelerationChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterYAccelerationChange
  Public Event AfterYAxisChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterYAxisChange
  Public Event AfterYPositionChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterYPositionChange
  Public Event AfterYVelocityChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterYVelocityChange
  Public Event AfterZAccelerationChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterZAccelerationChange
  Public Event AfterZAxisChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterZAxisChange
  Public Event AfterZPositionChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterZPositionChange
  Public Event AfterZVelocityChange(ByVal sender As Object, ByVal e As SingleEventArgs) Implements IPhisics.AfterZVelocityChange
  ''' <summary>
  ''' Before events receive change args holding the old and proposed values and a Cancel flag. A
  ''' handler that sets Cancel stops the store and suppresses the matching After event.
  ''' </summary>
  Public Event BeforeAccelerationChange(ByVal sender As Object, ByVal e As VectorChangeEventArgs) Implements IPhisics.BeforeAccelerationChange
  Public Event BeforeAxisChange(ByVal sender As Object, ByVal e As VectorChangeEventArgs) Implements IPhisics.BeforeAxisChange
  Public Event BeforeMaxVelocityChange(ByVal sender As Object, ByVal e As VectorChangeEventArgs) Implements IPhisics.BeforeMaxVelocityChange
  Public Event BeforeMaxXVelocityChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMaxXVelocityChange
  Public Event BeforeMaxYVelocityChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMaxYVelocityChange
  Public Event BeforeMaxZVelocityChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMaxZVelocityChange
  Public Event BeforeMinVelocityChange(ByVal sender As Object, ByVal e As VectorChangeEventArgs) Implements IPhisics.BeforeMinVelocityChange
  Public Event BeforeMinXVelocityChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMinXVelocityChange
  Public Event BeforeMinYVelocityChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMinYVelocityChange
  Public Event BeforeMinZVelocityChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMinZVelocityChange
  Public Event BeforePositionChange(ByVal sender As Object, ByVal e As VectorChangeEventArgs) Implements IPhisics.BeforePositionChange
  Public Event BeforeVelocityChange(ByVal sender As Object, ByVal e As VectorChangeEventArgs) Implements IPhisics.BeforeVelocityChange
  Public Event BeforeWeightChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeWeightChange
  Public Event BeforeXAccelerationChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeXAccelerationChange
  Public Event BeforeXAxisChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeXAxisChange
  Public Event BeforeXPositionChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeXPositionChange
  Public Event BeforeXVelocityChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeXVelocityChange
  Public Event BeforeYAccelerationChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeYAccelerationChange
  Public Event BeforeYAxisChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeYAxisChange
  Public Event BeforeYPositionChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeYPositionChange
  Public Event BeforeYVelocityChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeYVelocityChange
  Public Event BeforeZAccelerationChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeZAccelerationChange
  Public Event BeforeZAxisChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeZAxisChange
  Public Event BeforeZPositionChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeZPositionChange
  Public Event BeforeZVelocityChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeZVelocityChange
  ''' <summary>
  ''' The Before events for the acceleration bounds are declared separately from the others but
  ''' behave the same way.
  ''' </summary>
  Public Event BeforeMaxAccelerationChange(ByVal sender As Object, ByVal e As VectorChangeEventArgs) Implements IPhisics.BeforeMaxAccelerationChange
  Public Event BeforeMaxXAccelerationChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMaxXAccelerationChange
  Public Event BeforeMaxYAccelerationChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMaxYAccelerationChange
  Public Event BeforeMaxZAccelerationChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMaxZAccelerationChange
  Public Event BeforeMinAccelerationChange(ByVal sender As Object, ByVal e As VectorChangeEventArgs) Implements IPhisics.BeforeMinAccelerationChange
  Public Event BeforeMinXAccelerationChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMinXAccelerationChange
  Public Event BeforeMinYAccelerationChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMinYAccelerationChange
  Public Event BeforeMinZAccelerationChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs) Implements IPhisics.BeforeMinZAccelerationChange
#End Region

#Region "Public properties"
#Region "Current acceleration describes by a 3d vector"
  ''' <summary>
  ''' Replacing the whole acceleration raises only BeforeAccelerationChange and
  ''' AfterAccelerationChange, not the X, Y or Z acceleration events. Listeners that watch
  ''' components alone miss changes made here.
  ''' </summary>
  Public Overridable Property Acceleration() As Vector Implements IPhisics.Acceleration
    Get
      Return mobjAcceleration
    End Get
    Set(ByVal value As Vector)
      ' The args capture the field's current value as the old value before any handler runs, so
      ' handlers can compare old and proposed values.
      Dim objArgs As New VectorChangeEventArgs(mobjAcceleration, value)
      ' A handler exception is swallowed by the empty Catch. As with any multicast delegate,
      ' handlers after the one that threw are not called, and the change still goes ahead unless
      ' Cancel was already set.
      Try
        RaiseEvent BeforeAccelerationChange(Me, objArgs)
      Catch
      End Try
      ' Example: if a handler sets Cancel, assigning a new acceleration leaves mobjAcceleration as
      ' it was and AfterAccelerationChange is never raised.
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      ' The stored value is NewValue as read after the handlers have run, not the value parameter.
      ' If a handler can replace NewValue through the args, that replacement is what gets stored.
      mobjAcceleration = objArgs.NewValue
      objArgs = Nothing
      ' After-handler exceptions are also ignored. The field is already updated at this point, so
      ' a failing listener cannot roll the change back.
      Try
        RaiseEvent AfterAccelerationChange(Me, New VectorEventArgs(mobjAcceleration))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Backing field shared with XAcceleration, YAcceleration and ZAcceleration. Because it is
  ''' Protected Friend, subclasses and code in the same assembly can write it directly, which
  ''' changes the value without raising any Before or After event.
  ''' </summary>
  Protected Friend mobjAcceleration As Vector
#End Region
#Region "An object oriention describes by a 3d vector"
  ''' <summary>
  ''' The orientation vector is stored exactly as given, with no normalizing or length check. A full
  ''' replacement fires only the Axis events, not the XAxis, YAxis or ZAxis ones.
  ''' </summary>
  Public Overridable Property Axis() As Vector Implements IPhisics.Axis
    Get
      Return mobjAxis
    End Get
    Set(ByVal value As Vector)
      ' Old value for the args is the whole current axis, so a Before handler sees all three
      ' components at once.
      Dim objArgs As New VectorChangeEventArgs(mobjAxis, value)
      Try
        RaiseEvent BeforeAxisChange(Me, objArgs)
      Catch
      End Try
      ' All handlers share this one args object, so a later handler can clear a Cancel that an
      ' earlier one set; only the flag's final value counts.
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      ' Whatever NewValue holds after the handlers becomes the axis; the value parameter itself is
      ' not read again.
      mobjAxis = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterAxisChange(Me, New VectorEventArgs(mobjAxis))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Backing field for Axis and its three component setters; direct writes to it skip the axis
  ''' events.
  ''' </summary>
  Protected Friend mobjAxis As Vector
#End Region
  ''' <summary>
  ''' Upper velocity bound as a Vector. This class only stores and announces it; it never compares
  ''' Velocity against it or checks that it stays above MinVelocity.
  ''' </summary>
  Public Overridable Property MaxVelocity() As Vector Implements IPhisics.MaxVelocity
    Get
      Return mobjMaxVelocity
    End Get
    Set(ByVal value As Vector)
      Dim objArgs As New VectorChangeEventArgs(mobjMaxVelocity, value)
      Try
        RaiseEvent BeforeMaxVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMaxVelocity = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMaxVelocityChange(Me, New VectorEventArgs(mobjMaxVelocity))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Edits only the X member of mobjMaxVelocity in place. It raises BeforeMaxXVelocityChange and
  ''' AfterMaxXVelocityChange but not the MaxVelocity vector events, so a listener on
  ''' AfterMaxVelocityChange is not told about this change.
  ''' </summary>
  Public Overridable Property MaxXVelocity() As Single Implements IPhisics.MaxXVelocity
    Get
      Return mobjMaxVelocity.X
    End Get
    Set(ByVal value As Single)
      ' The old value comes straight from the field's X. Example: with a bound of (10, 5, 2),
      ' setting 12 gives args with old 10 and proposed 12.
      Dim objArgs As New SingleChangeEventArgs(mobjMaxVelocity.X, value)
      Try
        RaiseEvent BeforeMaxXVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      ' Continuing the example: if not cancelled, the bound becomes (12, 5, 2) and
      ' AfterMaxXVelocityChange reports 12, while Y and Z stay untouched.
      mobjMaxVelocity.X = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMaxXVelocityChange(Me, New SingleEventArgs(mobjMaxVelocity.X))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Changes only the Y member of the upper velocity bound, with its own Before/After pair and no
  ''' vector-level notification.
  ''' </summary>
  Public Overridable Property MaxYVelocity() As Single Implements IPhisics.MaxYVelocity
    Get
      Return mobjMaxVelocity.Y
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjMaxVelocity.Y, value)
      Try
        RaiseEvent BeforeMaxYVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      ' The write goes into the shared field, so a later read of MaxVelocity shows the new Y
      ' alongside the old X and Z.
      mobjMaxVelocity.Y = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMaxYVelocityChange(Me, New SingleEventArgs(mobjMaxVelocity.Y))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Changes only the Z member of the upper velocity bound, with the same cancel and
  ''' exception-swallowing rules as the X and Y setters.
  ''' </summary>
  Public Overridable Property MaxZVelocity() As Single Implements IPhisics.MaxZVelocity
    Get
      Return mobjMaxVelocity.Z
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjMaxVelocity.Z, value)
      Try
        RaiseEvent BeforeMaxZVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMaxVelocity.Z = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMaxZVelocityChange(Me, New SingleEventArgs(mobjMaxVelocity.Z))
      Catch
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Lower velocity bound as a whole Vector. No check keeps each component at or below the matching
  ''' MaxVelocity component, so a minimum above the maximum is stored as given.
  ''' </summary>
  Public Overridable Property MinVelocity() As Vector Implements IPhisics.MinVelocity
    Get
      Return mobjMinVelocity
    End Get
    Set(ByVal value As Vector)
      ' Old and proposed bounds both go into the args, which lets a Before handler compare them
      ' with MaxVelocity and cancel if it wants that rule enforced.
      Dim objArgs As New VectorChangeEventArgs(mobjMinVelocity, value)
      Try
        RaiseEvent BeforeMinVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMinVelocity = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMinVelocityChange(Me, New VectorEventArgs(mobjMinVelocity))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Component setter on the lower velocity bound; MinVelocity vector listeners are not notified.
  ''' </summary>
  Public Overridable Property MinXVelocity() As Single Implements IPhisics.MinXVelocity
    Get
      Return mobjMinVelocity.X
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjMinVelocity.X, value)
      Try
        RaiseEvent BeforeMinXVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      ' Writes directly into the X member of the shared field, so MinVelocity read afterwards
      ' reflects the new X.
      mobjMinVelocity.X = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMinXVelocityChange(Me, New SingleEventArgs(mobjMinVelocity.X))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Y member of the lower velocity bound, announced only through the MinY event pair.
  ''' </summary>
  Public Overridable Property MinYVelocity() As Single Implements IPhisics.MinYVelocity
    Get
      Return mobjMinVelocity.Y
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjMinVelocity.Y, value)
      Try
        RaiseEvent BeforeMinYVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMinVelocity.Y = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMinYVelocityChange(Me, New SingleEventArgs(mobjMinVelocity.Y))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Z member of the lower velocity bound, announced only through the MinZ event pair.
  ''' </summary>
  Public Overridable Property MinZVelocity() As Single Implements IPhisics.MinZVelocity
    Get
      Return mobjMinVelocity.Z
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjMinVelocity.Z, value)
      Try
        RaiseEvent BeforeMinZVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMinVelocity.Z = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMinZVelocityChange(Me, New SingleEventArgs(mobjMinVelocity.Z))
      Catch
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Assigning a whole new position raises the Position event pair once. Setting X, Y and Z one
  ''' after another instead raises three separate component pairs and no Position event.
  ''' </summary>
  Public Overridable Property Position() As Vector Implements IPhisics.Position
    Get
      Return mobjPosition
    End Get
    Set(ByVal value As Vector)
      ' Example: from (0, 0, 0), setting (1, 2, 3) gives args with old (0, 0, 0) and proposed (1,
      ' 2, 3). An uncancelled change stores (1, 2, 3), and AfterPositionChange reports it.
      Dim objArgs As New VectorChangeEventArgs(mobjPosition, value)
      Try
        RaiseEvent BeforePositionChange(Me, objArgs)
      Catch
      End Try
      ' On cancel the method returns before touching mobjPosition, so the old position remains and
      ' no After event fires.
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjPosition = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterPositionChange(Me, New VectorEventArgs(mobjPosition))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Backing field shared by Position, XPosition, YPosition and ZPosition; direct writes to it
  ''' raise no position events.
  ''' </summary>
  Protected Friend mobjPosition As Vector
  ''' <summary>
  ''' Current velocity, stored without reference to MinVelocity, MaxVelocity or Acceleration.
  ''' Nothing in this class advances Position from it.
  ''' </summary>
  Public Overridable Property Velocity() As Vector Implements IPhisics.Velocity
    Get
      Return mobjVelocity
    End Get
    Set(ByVal value As Vector)
      Dim objArgs As New VectorChangeEventArgs(mobjVelocity, value)
      Try
        RaiseEvent BeforeVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      ' Stores the args' NewValue, so any limiting of velocity has to happen in a Before handler
      ' or in an overriding subclass.
      mobjVelocity = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterVelocityChange(Me, New VectorEventArgs(mobjVelocity))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Backing field for Velocity and its three component properties; being Protected Friend, it can
  ''' be changed without events.
  ''' </summary>
  Protected Friend mobjVelocity As Vector
  ''' <summary>
  ''' Any Single, including zero or a negative number, is stored if no handler cancels, since the
  ''' setter does no range check.
  ''' </summary>
  Public Overridable Property Weight() As Single Implements IPhisics.Weight
    Get
      Return msngWeight
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(msngWeight, value)
      Try
        RaiseEvent BeforeWeightChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      ' The stored weight is what the args hold after the handlers, and the After event reports
      ' that same number.
      msngWeight = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterWeightChange(Me, New SingleEventArgs(msngWeight))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Starts at 0, the default for Single, until first assigned; direct writes bypass the weight
  ''' events.
  ''' </summary>
  Protected Friend msngWeight As Single
  ''' <summary>
  ''' Component of the same field that Acceleration returns. After this setter runs, Acceleration
  ''' shows the new X, but AfterAccelerationChange is not raised.
  ''' </summary>
  Public Overridable Property XAcceleration() As Single Implements IPhisics.XAcceleration
    Get
      Return mobjAcceleration.X
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjAcceleration.X, value)
      Try
        RaiseEvent BeforeXAccelerationChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjAcceleration.X = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterXAccelerationChange(Me, New SingleEventArgs(mobjAcceleration.X))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' X member of the orientation axis; changing it alone leaves the axis unnormalized and fires
  ''' only the XAxis event pair.
  ''' </summary>
  Public Overridable Property XAxis() As Single Implements IPhisics.XAxis
    Get
      Return mobjAxis.X
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjAxis.X, value)
      Try
        RaiseEvent BeforeXAxisChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjAxis.X = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterXAxisChange(Me, New SingleEventArgs(mobjAxis.X))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Moves the object along X only. Example: from (4, 0, 0), setting 7 gives args with old 4 and
  ''' proposed 7, then (7, 0, 0) after the store.
  ''' </summary>
  Public Overridable Property XPosition() As Single Implements IPhisics.XPosition
    Get
      Return mobjPosition.X
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjPosition.X, value)
      Try
        RaiseEvent BeforeXPositionChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjPosition.X = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterXPositionChange(Me, New SingleEventArgs(mobjPosition.X))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' X member of the current velocity; the bounds in MinXVelocity and MaxXVelocity are not applied
  ''' here.
  ''' </summary>
  Public Overridable Property XVelocity() As Single Implements IPhisics.XVelocity
    Get
      Return mobjVelocity.X
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjVelocity.X, value)
      Try
        RaiseEvent BeforeXVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjVelocity.X = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterXVelocityChange(Me, New SingleEventArgs(mobjVelocity.X))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Y member of the current acceleration, with its own event pair and no Acceleration vector
  ''' event.
  ''' </summary>
  Public Overridable Property YAcceleration() As Single Implements IPhisics.YAcceleration
    Get
      Return mobjAcceleration.Y
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjAcceleration.Y, value)
      Try
        RaiseEvent BeforeYAccelerationChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjAcceleration.Y = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterYAccelerationChange(Me, New SingleEventArgs(mobjAcceleration.Y))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Y member of the orientation axis, written into the shared axis field.
  ''' </summary>
  Public Overridable Property YAxis() As Single Implements IPhisics.YAxis
    Get
      Return mobjAxis.Y
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjAxis.Y, value)
      Try
        RaiseEvent BeforeYAxisChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjAxis.Y = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterYAxisChange(Me, New SingleEventArgs(mobjAxis.Y))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Y member of the position; the Position vector listeners are not notified of this change.
  ''' </summary>
  Public Overridable Property YPosition() As Single Implements IPhisics.YPosition
    Get
      Return mobjPosition.Y
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjPosition.Y, value)
      Try
        RaiseEvent BeforeYPositionChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjPosition.Y = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterYPositionChange(Me, New SingleEventArgs(mobjPosition.Y))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Y member of the current velocity, stored as accepted without checking it against the velocity
  ''' bounds.
  ''' </summary>
  Public Overridable Property YVelocity() As Single Implements IPhisics.YVelocity
    Get
      Return mobjVelocity.Y
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjVelocity.Y, value)
      Try
        RaiseEvent BeforeYVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjVelocity.Y = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterYVelocityChange(Me, New SingleEventArgs(mobjVelocity.Y))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Z member of the current acceleration; the whole-vector Acceleration events stay silent.
  ''' </summary>
  Public Overridable Property ZAcceleration() As Single Implements IPhisics.ZAcceleration
    Get
      Return mobjAcceleration.Z
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjAcceleration.Z, value)
      Try
        RaiseEvent BeforeZAccelerationChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjAcceleration.Z = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterZAccelerationChange(Me, New SingleEventArgs(mobjAcceleration.Z))
      Catch
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Z member of the orientation axis, with the same cancel and exception rules as the other axis
  ''' setters.
  ''' </summary>
  Public Overridable Property ZAxis() As Single Implements IPhisics.ZAxis
    Get
      Return mobjAxis.Z
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjAxis.Z, value)
      Try
        RaiseEvent BeforeZAxisChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjAxis.Z = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterZAxisChange(Me, New SingleEventArgs(mobjAxis.Z))
      Catch
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Z member of the position. Three separate component sets produce three Before/After pairs, each
  ''' of which can be cancelled independently.
  ''' </summary>
  Public Overridable Property ZPosition() As Single Implements IPhisics.ZPosition
    Get
      Return mobjPosition.Z
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjPosition.Z, value)
      Try
        RaiseEvent BeforeZPositionChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjPosition.Z = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterZPositionChange(Me, New SingleEventArgs(mobjPosition.Z))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Z member of the current velocity. A cancel here leaves the X and Y members, and any changes
  ''' already made to them, in place.
  ''' </summary>
  Public Overridable Property ZVelocity() As Single Implements IPhisics.ZVelocity
    Get
      Return mobjVelocity.Z
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjVelocity.Z, value)
      Try
        RaiseEvent BeforeZVelocityChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjVelocity.Z = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterZVelocityChange(Me, New SingleEventArgs(mobjVelocity.Z))
      Catch
      End Try
    End Set
  End Property
#End Region
#Region "Extra properties"
  ''' <summary>
  ''' Upper acceleration bound as a Vector. Like the velocity bounds, it is only stored and
  ''' announced and never applied to Acceleration in this class.
  ''' </summary>
  Public Overridable Property MaxAcceleration() As Vector Implements IPhisics.MaxAcceleration
    Get
      Return mobjMaxAcceleration
    End Get
    Set(ByVal value As Vector)
      Dim objArgs As New VectorChangeEventArgs(mobjMaxAcceleration, value)
      Try
        RaiseEvent BeforeMaxAccelerationChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      ' Replaces the whole bound in one step, so listeners on the MaxX, MaxY and MaxZ acceleration
      ' events receive nothing.
      mobjMaxAcceleration = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMaxAccelerationChange(Me, New VectorEventArgs(mobjMaxAcceleration))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' X member of the upper acceleration bound, edited in place inside mobjMaxAcceleration.
  ''' </summary>
  Public Overridable Property MaxXAcceleration() As Single Implements IPhisics.MaxXAcceleration
    Get
      Return mobjMaxAcceleration.X
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjMaxAcceleration.X, value)
      Try
        RaiseEvent BeforeMaxXAccelerationChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMaxAcceleration.X = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMaxXAccelerationChange(Me, New SingleEventArgs(mobjMaxAcceleration.X))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Y member of the upper acceleration bound, announced only through its own event pair.
  ''' </summary>
  Public Overridable Property MaxYAcceleration() As Single Implements IPhisics.MaxYAcceleration
    Get
      Return mobjMaxAcceleration.Y
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjMaxAcceleration.Y, value)
      Try
        RaiseEvent BeforeMaxYAccelerationChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMaxAcceleration.Y = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMaxYAccelerationChange(Me, New SingleEventArgs(mobjMaxAcceleration.Y))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Z member of the upper acceleration bound, announced only through its own event pair.
  ''' </summary>
  Public Overridable Property MaxZAcceleration() As Single Implements IPhisics.MaxZAcceleration
    Get
      Return mobjMaxAcceleration.Z
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjMaxAcceleration.Z, value)
      Try
        RaiseEvent BeforeMaxZAccelerationChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMaxAcceleration.Z = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMaxZAccelerationChange(Me, New SingleEventArgs(mobjMaxAcceleration.Z))
      Catch
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Lower acceleration bound as a Vector. No check keeps it below MaxAcceleration, and the current
  ''' Acceleration is not clamped to it.
  ''' </summary>
  Public Overridable Property MinAcceleration() As Vector Implements IPhisics.MinAcceleration
    Get
      Return mobjMinAcceleration
    End Get
    Set(ByVal value As Vector)
      Dim objArgs As New VectorChangeEventArgs(mobjMinAcceleration, value)
      Try
        RaiseEvent BeforeMinAccelerationChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMinAcceleration = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMinAccelerationChange(Me, New VectorEventArgs(mobjMinAcceleration))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' X member of the lower acceleration bound; MinAcceleration vector listeners are not told about
  ''' this change.
  ''' </summary>
  Public Overridable Property MinXAcceleration() As Single Implements IPhisics.MinXAcceleration
    Get
      Return mobjMinAcceleration.X
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjMinAcceleration.X, value)
      Try
        RaiseEvent BeforeMinXAccelerationChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMinAcceleration.X = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMinXAccelerationChange(Me, New SingleEventArgs(mobjMinAcceleration.X))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Y member of the lower acceleration bound, written into the shared field so that
  ''' MinAcceleration shows it afterwards.
  ''' </summary>
  Public Overridable Property MinYAcceleration() As Single Implements IPhisics.MinYAcceleration
    Get
      Return mobjMinAcceleration.Y
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjMinAcceleration.Y, value)
      Try
        RaiseEvent BeforeMinYAccelerationChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMinAcceleration.Y = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMinYAccelerationChange(Me, New SingleEventArgs(mobjMinAcceleration.Y))
      Catch
      End Try
    End Set
  End Property
  ''' <summary>
  ''' Z member of the lower acceleration bound, following the same Before, store, After sequence as
  ''' every other setter.
  ''' </summary>
  Public Overridable Property MinZAcceleration() As Single Implements IPhisics.MinZAcceleration
    Get
      Return mobjMinAcceleration.Z
    End Get
    Set(ByVal value As Single)
      Dim objArgs As New SingleChangeEventArgs(mobjMinAcceleration.Z, value)
      Try
        RaiseEvent BeforeMinZAccelerationChange(Me, objArgs)
      Catch
      End Try
      If objArgs.Cancel Then
        objArgs = Nothing
        Return
      End If
      mobjMinAcceleration.Z = objArgs.NewValue
      objArgs = Nothing
      Try
        RaiseEvent AfterMinZAccelerationChange(Me, New SingleEventArgs(mobjMinAcceleration.Z))
      Catch
      End Try
    End Set
  End Property

  ''' <summary>
  ''' The four bound fields are each shared by one vector property and three component properties.
  ''' Writing any of them directly, as subclasses and same-assembly code can, raises no events.
  ''' </summary>
  Protected Friend mobjMinVelocity As Vector
  Protected Friend mobjMaxVelocity As Vector
  Protected Friend mobjMinAcceleration As Vector
  Protected Friend mobjMaxAcceleration As Vector
#End Region
End Class
