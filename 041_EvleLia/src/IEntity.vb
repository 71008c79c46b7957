''' <summary>
''' Declares the change notifications for a scene entity. The name, the mesh, and each X, Y and Z
''' component of position, axis, rotation and scale get a pair of events. The Before event passes
''' Cancel by reference so a handler can veto the change. The Changed event reports the old and new
''' value once the change has been made. Layer's setters show how such pairs are raised: Before
''' first, return on Cancel, then store and raise Changed.
''' </summary>
Public Interface IEntity

#Region " Events "

#Region " Name "

	''' <summary>
	''' NewValue is passed by value, so a handler can veto the requested name but cannot replace it.
	''' </summary>
	Event BeforeNameChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	Event NameChanged(ByVal OldValue As String, ByVal NewValue As String)

#End Region

#Region " Position "

#Region " Position X "

	''' <summary>
	''' Components are Single. OldValue is the current value and NewValue the requested one.
	''' </summary>
	Event BeforePositionXChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event PositionXChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#Region " Position Y "

	Event BeforePositionYChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event PositionYChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#Region " Position Z "

	Event BeforePositionZChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event PositionZChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#End Region

#Region " Axis "

#Region " Axis X "

	''' <summary>
	''' Axis follows the same pattern as position, with one cancellable pair per component.
	''' </summary>
	Event BeforeAxisXChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event AxisXChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#Region " Axis Y "

	Event BeforeAxisYChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event AxisYChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#Region " Axis Z "

	Event BeforeAxisZChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event AxisZChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#End Region

#Region " Rotation "

#Region " Rotation X "

	''' <summary>
	''' Rotation repeats the pattern per component, with the same Single old and new values.
	''' </summary>
	Event BeforeRotationXChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event RotationXChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#Region " Rotation Y "

	Event BeforeRotationYChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event RotationYChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#Region " Rotation Z "

	Event BeforeRotationZChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event RotationZChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#End Region

#Region " Scale "

#Region " Scale X "

	''' <summary>
	''' Scale repeats it again. Nothing here limits the values a handler may see, such as zero or
	''' negative scale.
	''' </summary>
	Event BeforeScaleXChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event ScaleXChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#Region " Scale Y "

	Event BeforeScaleYChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event ScaleYChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#Region " Scale Z "

	Event BeforeScaleZChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single)
	Event ScaleZChanged(ByVal OldValue As Single, ByVal NewValue As Single)

#End Region

#End Region

#Region " Mesh "

	''' <summary>
	''' The mesh is carried as a String value, not as a Mesh object.
	''' </summary>
	Event BeforeMeshChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
	Event MeshChanged(ByVal OldValue As String, ByVal NewValue As String)

#End Region

#End Region

End Interface
