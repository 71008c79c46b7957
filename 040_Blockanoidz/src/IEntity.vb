' Declares the event handler delegate types for an entity, nested inside the IEntity interface so
' they are referred to as IEntity.NameChangedEventHandler and so on. Each value has a pair: a
' Before...Change handler called ahead of a change, whose ByRef Cancel lets a handler veto it, and
' a ...Changed handler that gets the old and new values afterwards. The pairs cover the parent,
' name, mesh and children, and twelve transform values: position, rotation, axis and scale on X, Y
' and Z.
Option Strict On
Option Explicit On

Public Interface IEntity

#Region "  Delegates  "
  ''' <summary>
  ''' The parent is passed as IEntity objects rather than by name. Cancel is ByRef, so a True set
  ''' inside a handler reaches the code that raised the event.
  ''' </summary>
  Delegate Sub BeforeParentChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As IEntity, ByVal NewValue As IEntity)
  Delegate Sub ParentChangedEventHandler(ByVal OldValue As IEntity, ByVal NewValue As IEntity)

  Delegate Sub BeforeNameChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
  Delegate Sub NameChangedEventHandler(ByVal OldValue As String, ByVal NewValue As String)

  ''' <summary>
  ''' The mesh is carried as a String, not as a Mesh object, so handlers see text values rather than
  ''' instances.
  ''' </summary>
  Delegate Sub BeforeMeshChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
  Delegate Sub MeshChangedEventHandler(ByVal OldValue As String, ByVal NewValue As String)

  ''' <summary>
  ''' Children change as whole EntityCollection values, old and new, rather than as single added or
  ''' removed entities.
  ''' </summary>
  Delegate Sub BeforeChildrenChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As EntityCollection, ByVal NewValue As EntityCollection)
  Delegate Sub ChildrenChangedEventHandler(ByVal OldValue As EntityCollection, ByVal NewValue As EntityCollection)

  ''' <summary>
  ''' Each transform component has its own pair of Single delegates rather than one vector-typed
  ''' pair.
  ''' </summary>
  Delegate Sub BeforePositionXChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub PositionXChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

  Delegate Sub BeforePositionYChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub PositionYChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

  Delegate Sub BeforePositionZChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub PositionZChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

  Delegate Sub BeforeRotationXChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub RotationXChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

  Delegate Sub BeforeRotationYChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub RotationYChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

  Delegate Sub BeforeRotationZChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub RotationZChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

  ''' <summary>
  ''' Axis X, Y and Z follow the same Single before and after pattern as position and rotation.
  ''' </summary>
  Delegate Sub BeforeAxisXChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub AxisXChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

  Delegate Sub BeforeAxisYChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub AxisYChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

  Delegate Sub BeforeAxisZChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub AxisZChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

  Delegate Sub BeforeScaleXChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub ScaleXChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

  Delegate Sub BeforeScaleYChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub ScaleYChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

  Delegate Sub BeforeScaleZChangeEventHandler(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
  Delegate Sub ScaleZChangedEventHandler(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

End Interface
