''' <summary>
''' Holds a scene object's position, axis, rotation, scale, mesh, name, parent, children and
''' bounding extents, and announces each change through a cancellable Before event followed by a
''' Changed event. Every setter follows the same sequence: return early when the value is unchanged,
''' raise the Before event with a ByRef Cancel flag that any handler can set, stop if cancelled,
''' store the new value, then raise the Changed event with the old and new values. Exceptions thrown
''' by handlers are caught and discarded at both stages. Position changes are raised twice, once for
''' IEntity listeners and once for xSceneLookUp.IEntry listeners, and the IEntry position properties
''' forward to the public ones, so both interfaces see the same state. The Min and Max bound setters
''' only let a bound move outward, and GetBounds and GetScaledBounds return the six extents through
''' ByRef parameters, the latter multiplied by the per-axis scale.
''' </summary>
Public Class Entity
#Region " Positions "
    Implements IEntity, xSceneLookUp.IEntry
#Region " Child "
    ''' <summary>
    ''' Backing fields are Protected Friend, so derived classes and code in the same assembly can
    ''' write them directly. A direct write skips the equality check, the cancel step and every
    ''' event the matching property would raise.
    ''' </summary>
    Protected Friend msngPositionX As Single
    Public Event BeforePositionXChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforePositionXChange
    Public Event PositionXChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.PositionXChanged

    Protected Friend msngPositionY As Single
    Public Event BeforePositionYChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforePositionYChange
    Public Event PositionYChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.PositionYChanged

    Protected Friend msngPositionZ As Single
    Public Event BeforePositionZChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforePositionZChange
    Public Event PositionZChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.PositionZChanged

    Protected Friend msngAxisX As Single
    Public Event BeforeAxisXChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforeAxisXChange
    Public Event AxisXChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.AxisXChanged

    Protected Friend msngAxisY As Single
    Public Event BeforeAxisYChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforeAxisYChange
    Public Event AxisYChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.AxisYChanged

    Protected Friend msngAxisZ As Single
    Public Event BeforeAxisZChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforeAxisZChange
    Public Event AxisZChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.AxisZChanged

    Protected Friend msngRotationX As Single
    Public Event BeforeRotationXChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforeRotationXChange
    Public Event RotationXChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.RotationXChanged

    Protected Friend msngRotationY As Single
    Public Event BeforeRotationYChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforeRotationYChange
    Public Event RotationYChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.RotationYChanged

    Protected Friend msngRotationZ As Single
    Public Event BeforeRotationZChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforeRotationZChange
    Public Event RotationZChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.RotationZChanged

    ''' <summary>
    ''' With all three scale fields at 1, GetScaledBounds returns exactly what GetBounds returns.
    ''' </summary>
    Protected Friend msngScaleX As Single = 1
    Public Event BeforeScaleXChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforeScaleXChange
    Public Event ScaleXChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.ScaleXChanged

    Protected Friend msngScaleY As Single = 1
    Public Event BeforeScaleYChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforeScaleYChange
    Public Event ScaleYChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.ScaleYChanged

    Protected Friend msngScaleZ As Single = 1
    Public Event BeforeScaleZChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.BeforeScaleZChange
    Public Event ScaleZChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements IEntity.ScaleZChanged
#End Region
#End Region
#Region " Strings "
#Region " Child "
    ''' <summary>
    ''' Starts as Nothing. The Name setter compares with the VB string = operator, which treats
    ''' Nothing and an empty string as equal, so assigning "" to a fresh entity raises no events and
    ''' leaves the field Nothing.
    ''' </summary>
    Protected Friend mstrName As String
    Public Event BeforeMeshChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String) Implements IEntity.BeforeMeshChange
    Protected Friend mstrMesh As String
    Public Event BeforeNameChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String) Implements IEntity.BeforeNameChange
    Public Event MeshChanged(ByVal OldValue As String, ByVal NewValue As String) Implements IEntity.MeshChanged
#End Region

    Public Event NameChanged(ByVal OldValue As String, ByVal NewValue As String) Implements IEntity.NameChanged
#End Region
#Region " Parent / Child "
    ''' <summary>
    ''' Starts as Nothing, meaning no parent. The Parent setter only swaps this reference and raises
    ''' events; nothing in this class adds the entity to the new parent's Children or removes it
    ''' from the old parent's.
    ''' </summary>
    Protected Friend mobjParent As IEntity
    Public Event BeforeParentChange(ByRef Cancel As Boolean, ByVal OldValue As IEntity, ByVal NewValue As IEntity) Implements IEntity.BeforeParentChange
    ''' <summary>
    ''' The Children setter can replace this with another instance or with Nothing. A reference to
    ''' the collection held elsewhere keeps pointing at the old collection after a replacement.
    ''' </summary>
    Protected Friend mobjChildren As EntityCollection
    Public Event BeforeChildrenChange(ByRef Cancel As Boolean, ByVal OldValue As EntityCollection, ByVal NewValue As EntityCollection) Implements IEntity.BeforeChildrenChange

    Public Event ParentChanged(ByVal OldValue As IEntity, ByVal NewValue As IEntity) Implements IEntity.ParentChanged
    Friend Event ParentChanged_Sender(ByVal sender As IEntity, ByVal OldValue As IEntity, ByVal NewValue As IEntity) ' fired after the global ParentChanged event
    Public Event ChildrenChanged(ByVal OldValue As EntityCollection, ByVal NewValue As EntityCollection) Implements IEntity.ChildrenChanged
#End Region
#Region " Construction "
    ''' <summary>
    ''' Children starts as an empty collection, so the getter returns Nothing only if a caller
    ''' assigns Nothing. The scale fields start at 1, and every bound field starts at 0.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Writes the field directly, so no BeforeChildrenChange or ChildrenChanged event fires
        ' during construction.
        mobjChildren = New EntityCollection
    End Sub
#End Region
#Region " IEntity Implementation "
#Region " Standard Implementation "
#Region " Child "

    Public Property Children() As EntityCollection Implements IEntity.Children
        Get
            Return Me.mobjChildren
        End Get
        Set(ByVal Value As EntityCollection)
            ' Is compares references, so only the exact same instance short-circuits. A different
            ' collection with the same members still goes through the cancel and change events.
            If Value Is mobjChildren Then Exit Property

            ' Cancel is passed ByRef to each handler in turn, so any one of them setting True
            ' vetoes the change. A later handler can set it back to False, and the last value
            ' written wins.
            Dim Cancel As Boolean = False

            ' The empty Catch swallows any exception from a handler. Handlers after the throwing
            ' one in the invocation list are not called, and Cancel keeps the value it held at
            ' that moment, so a throwing handler does not by itself block the change.
            Try
                RaiseEvent BeforeChildrenChange(Cancel, mobjChildren, Value)
            Catch

            End Try
            If Cancel = True Then Exit Property

            ' The old reference is captured before the assignment so ChildrenChanged can report
            ' it. By the time that event fires the field already holds the new value, so handlers
            ' reading Children see the new collection.
            Dim oldValue As EntityCollection = mobjChildren
            mobjChildren = Value

            Try
                ' A handler exception here is discarded after the assignment, so the change is
                ' never rolled back.
                RaiseEvent ChildrenChanged(oldValue, Value)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Setting Parent raises three events in order: BeforeParentChange, which can cancel, then
    ''' ParentChanged, then ParentChanged_Sender. The last one also carries this entity, so one
    ''' assembly-internal handler attached to many entities can tell which entity changed.
    ''' </summary>
    Public Property Parent() As IEntity Implements IEntity.Parent
        Get
            Return mobjParent
        End Get
        Set(ByVal Value As IEntity)
            ' Is compares references, so assigning the current parent, or Nothing when there is
            ' none, exits with no events.
            If Value Is mobjParent Then Exit Property

            Dim Cancel As Boolean = False

            Try
                RaiseEvent BeforeParentChange(Cancel, mobjParent, Value)
            Catch

            End Try
            ' A cancelled change keeps the old parent and raises neither ParentChanged nor
            ' ParentChanged_Sender.
            If Cancel = True Then Exit Property

            Dim oldValue As IEntity = mobjParent
            mobjParent = Value

            ' raised first as is directional to the parent
            Try
                ' Both raises share one Try, so an exception in a ParentChanged handler skips
                ' ParentChanged_Sender entirely, even though the new parent is already stored.
                RaiseEvent ParentChanged(oldValue, Value)

                ' in turn fire a sender based (thus, no cancel) event to that parent changed has occurred
                RaiseEvent ParentChanged_Sender(Me, oldValue, Value)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Overridable: the IEntry forwarding property calls this through virtual dispatch, so an
    ''' override also governs changes made through xSceneLookUp.IEntry.
    ''' </summary>
    Public Overridable Property PositionX() As Single Implements IEntity.PositionX
        Get
            Return msngPositionX
        End Get
        Set(ByVal Value As Single)
            ' Single equality follows IEEE rules, and NaN never compares equal. Assigning NaN
            ' therefore always passes this check and raises events, even when the field already
            ' holds NaN.
            If Value = msngPositionX Then Exit Property

            Dim Cancel As Boolean = False
            Try
                ' The IEntity Before event is raised first, then the IEntry one with the same
                ' ByRef Cancel, so a veto from either group of listeners stops the change. If an
                ' IEntity handler throws, the IEntry Before event is not raised for this
                ' assignment.
                RaiseEvent BeforePositionXChange(Cancel, msngPositionX, Value)
                RaiseEvent BeforePositionXChange_xSceneLookUp_IEntry(Cancel, msngPositionX, Value)
            Catch

            End Try
            ' On cancel nothing is written and neither PositionXChanged event fires.
            If Cancel Then Exit Property

            Dim OldValue As Single = msngPositionX
            ' The field is written before the Changed events, so handlers that read PositionX see
            ' the new value.
            msngPositionX = Value

            Try
                ' The two raises are paired as in the Before step. An exception in an IEntity
                ' PositionXChanged handler skips the IEntry PositionXChanged event, so a listener
                ' attached only through IEntry would not hear about the move.
                RaiseEvent PositionXChanged(OldValue, Value)
                RaiseEvent PositionXChanged_xSceneLookUp_IEntry(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Same sequence as PositionX, including the paired IEntity and IEntry events, applied to the Y
    ''' field.
    ''' </summary>
    Public Overridable Property PositionY() As Single Implements IEntity.PositionY
        Get
            Return msngPositionY
        End Get
        Set(ByVal Value As Single)
            If Value = msngPositionY Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforePositionYChange(Cancel, msngPositionY, Value)
                RaiseEvent BeforePositionYChange_xSceneLookUp_IEntry(Cancel, msngPositionY, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngPositionY
            msngPositionY = Value

            Try
                RaiseEvent PositionYChanged(OldValue, Value)
                RaiseEvent PositionYChanged_xSceneLookUp_IEntry(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Same sequence as PositionX, including the paired IEntity and IEntry events, applied to the Z
    ''' field.
    ''' </summary>
    Public Overridable Property PositionZ() As Single Implements IEntity.PositionZ
        Get
            Return msngPositionZ
        End Get
        Set(ByVal Value As Single)
            If Value = msngPositionZ Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforePositionZChange(Cancel, msngPositionZ, Value)
                RaiseEvent BeforePositionZChange_xSceneLookUp_IEntry(Cancel, msngPositionZ, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngPositionZ
            msngPositionZ = Value

            Try
                RaiseEvent PositionZChanged(OldValue, Value)
                RaiseEvent PositionZChanged_xSceneLookUp_IEntry(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' The Axis, Scale and Rotation setters follow the PositionX sequence but raise only the
    ''' IEntity events, so xSceneLookUp.IEntry listeners are not told about these changes.
    ''' </summary>
    Public Overridable Property AxisX() As Single Implements IEntity.AxisX
        Get
            Return msngAxisX
        End Get
        Set(ByVal Value As Single)
            If Value = msngAxisX Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeAxisXChange(Cancel, msngAxisX, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngAxisX
            msngAxisX = Value

            Try
                RaiseEvent AxisXChanged(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
    Public Overridable Property AxisY() As Single Implements IEntity.AxisY
        Get
            Return msngAxisY
        End Get
        Set(ByVal Value As Single)
            If Value = msngAxisY Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeAxisYChange(Cancel, msngAxisY, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngAxisY
            msngAxisY = Value

            Try
                RaiseEvent AxisYChanged(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
    Public Overridable Property AxisZ() As Single Implements IEntity.AxisZ
        Get
            Return msngAxisZ
        End Get
        Set(ByVal Value As Single)
            If Value = msngAxisZ Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeAxisZChange(Cancel, msngAxisZ, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngAxisZ
            msngAxisZ = Value

            Try
                RaiseEvent AxisZChanged(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Any value is accepted, including 0 and negatives. GetScaledBounds multiplies by it, so 0
    ''' collapses both X bounds to 0 and a negative value swaps which of them is larger.
    ''' </summary>
    Public Overridable Property ScaleX() As Single Implements IEntity.ScaleX
        Get
            Return msngScaleX
        End Get
        Set(ByVal Value As Single)
            If Value = msngScaleX Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeScaleXChange(Cancel, msngScaleX, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngScaleX
            msngScaleX = Value

            Try
                RaiseEvent ScaleXChanged(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
    Public Overridable Property ScaleY() As Single Implements IEntity.ScaleY
        Get
            Return msngScaleY
        End Get
        Set(ByVal Value As Single)
            If Value = msngScaleY Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeScaleYChange(Cancel, msngScaleY, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngScaleY
            msngScaleY = Value

            Try
                RaiseEvent ScaleYChanged(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
    Public Overridable Property ScaleZ() As Single Implements IEntity.ScaleZ
        Get
            Return msngScaleZ
        End Get
        Set(ByVal Value As Single)
            If Value = msngScaleZ Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeScaleZChange(Cancel, msngScaleZ, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngScaleZ
            msngScaleZ = Value

            Try
                RaiseEvent ScaleZChanged(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' No wrapping or range limit is applied. For example, 370 and 10 are stored as different
    ''' values, and changing from one to the other raises events.
    ''' </summary>
    Public Overridable Property RotationX() As Single Implements IEntity.RotationX
        Get
            Return msngRotationX
        End Get
        Set(ByVal Value As Single)
            If Value = msngRotationX Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeRotationXChange(Cancel, msngRotationX, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngRotationX
            msngRotationX = Value

            Try
                RaiseEvent RotationXChanged(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
    Public Overridable Property RotationY() As Single Implements IEntity.RotationY
        Get
            Return msngRotationY
        End Get
        Set(ByVal Value As Single)
            If Value = msngRotationY Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeRotationYChange(Cancel, msngRotationY, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngRotationY
            msngRotationY = Value

            Try
                RaiseEvent RotationYChanged(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
    Public Overridable Property RotationZ() As Single Implements IEntity.RotationZ
        Get
            Return msngRotationZ
        End Get
        Set(ByVal Value As Single)
            If Value = msngRotationZ Then Exit Property

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeRotationZChange(Cancel, msngRotationZ, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngRotationZ
            msngRotationZ = Value

            Try
                RaiseEvent RotationZChanged(OldValue, Value)
            Catch

            End Try
        End Set
    End Property
#End Region
#End Region
#Region " Strings "
    ''' <summary>
    ''' Same cancel-and-notify sequence as Name, applied to the mesh string.
    ''' </summary>
    Public Property Mesh() As String Implements IEntity.Mesh
        Get
            Return Me.mstrMesh
        End Get
        Set(ByVal Value As String)
            ' The comparison uses string =, not Is, so a different string instance with the same
            ' text exits early. Nothing and "" count as equal here.
            If Value = Me.mstrMesh Then Exit Property

            Dim Cancel As Boolean = False

            Try
                RaiseEvent BeforeMeshChange(Cancel, Me.mstrMesh, Value)
            Catch

            End Try
            If Cancel = True Then Exit Property

            Dim oldValue As String = Me.mstrMesh
            Me.mstrMesh = Value

            Try
                RaiseEvent MeshChanged(oldValue, Value)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Stored as given. No uniqueness check is made, so two entities may share a name.
    ''' </summary>
    Public Property Name() As String Implements IEntity.Name
        Get
            Return Me.mstrName
        End Get
        Set(ByVal Value As String)
            If Value = Me.mstrName Then Exit Property

            Dim Cancel As Boolean = False

            Try
                RaiseEvent BeforeNameChange(Cancel, Me.mstrName, Value)
            Catch

            End Try
            If Cancel = True Then Exit Property

            Dim oldValue As String = Me.mstrName
            Me.mstrName = Value

            Try
                RaiseEvent NameChanged(oldValue, Value)
            Catch

            End Try
        End Set
    End Property
#End Region
#End Region
#Region " Bounds - accounting for object and children "
    ''' <summary>
    ''' These bound events are declared only for xSceneLookUp.IEntry and have no IEntity
    ''' counterpart. Only the Min and Max property setters raise them.
    ''' </summary>
    Public Event BeforeMaxXChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.BeforeMaxXChange
    Public Event BeforeMaxYChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.BeforeMaxYChange
    Public Event BeforeMaxZChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.BeforeMaxZChange
    Public Event BeforeMinXChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.BeforeMinXChange
    Public Event BeforeMinYChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.BeforeMinYChange
    Public Event BeforeMinZChange(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.BeforeMinZChange

    Public Event MaxXChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.MaxXChanged
    Public Event MaxYChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.MaxYChanged
    Public Event MaxZChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.MaxZChanged
    Public Event MinXChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.MinXChanged
    Public Event MinYChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.MinYChanged
    Public Event MinZChanged(ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.MinZChanged

    ''' <summary>
    ''' These private events implement the IEntry position events under different names, so the
    ''' class can expose both an IEntity and an IEntry version of each position event. Only the
    ''' Position setters raise them.
    ''' </summary>
    Private Event BeforePositionXChange_xSceneLookUp_IEntry(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.BeforePositionXChange
    Private Event BeforePositionYChange_xSceneLookUp_IEntry(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.BeforePositionYChange
    Private Event BeforePositionZChange_xSceneLookUp_IEntry(ByRef Cancel As Boolean, ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.BeforePositionZChange

    Private Event PositionXChanged_xSceneLookUp_IEntry(ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.PositionXChanged
    Private Event PositionYChanged_xSceneLookUp_IEntry(ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.PositionYChanged
    Private Event PositionZChanged_xSceneLookUp_IEntry(ByVal OldValue As Single, ByVal NewValue As Single) Implements xSceneLookUp.IEntry.PositionZChanged

    Protected Friend msngMinY As Single
    ''' <summary>
    ''' Grow-only: a smaller Value is replaced by the current maximum. Because the field starts at
    ''' 0, a MaxX set only through this property never drops below 0. With MaxX = 5, assigning 3
    ''' leaves 5 stored, while assigning 8 stores 8 and raises the events with 5 and 8.
    ''' </summary>
    Public Property MaxX() As Single Implements xSceneLookUp.IEntry.MaxX
        Get
            Return msngMaxX
        End Get
        Set(ByVal Value As Single)
            If msngMaxX = Value Then Exit Property

            If Value < msngMaxX Then Value = msngMaxX

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeMaxXChange(Cancel, msngMaxX, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngMaxX
            msngMaxX = Value

            Try
                RaiseEvent MaxXChanged(OldValue, msngMaxX)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Same grow-only rule as MaxX, applied to Y.
    ''' </summary>
    Public Property MaxY() As Single Implements xSceneLookUp.IEntry.MaxY
        Get
            Return msngMaxY
        End Get
        Set(ByVal Value As Single)
            If msngMaxY = Value Then Exit Property

            If Value < msngMaxY Then Value = msngMaxY

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeMaxYChange(Cancel, msngMaxY, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngMaxY
            msngMaxY = Value

            Try
                RaiseEvent MaxYChanged(OldValue, msngMaxY)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' All six bounds start at 0, Max values only grow and Min values only shrink through their
    ''' properties. As a result, bounds set that way always keep Min &lt;= 0 &lt;= Max, so the box
    ''' contains the local origin. Direct writes to these fields bypass that rule.
    ''' </summary>
    Protected Friend msngMaxX As Single
    Protected Friend msngMaxY As Single

    ''' <summary>
    ''' Properties to hold the bounds of this entity
    ''' </summary>
    Protected Friend msngMaxZ As Single
    Protected Friend msngMinX As Single
    Protected Friend msngMinZ As Single

#End Region

#Region " Bounds - accounting for object and children and scaling - scaling in rare cases could be neg"

    ''' <summary>
    ''' Scaling occurs after the local translations of boundary placement has occured.
    ''' Thus, this can be called to turn the local modified bounds into the scaled width
    ''' and height
    ''' </summary>
    Public Sub GetScaledBounds(ByRef MinX As Single, ByRef MinY As Single, ByRef MinZ As Single, _
        ByRef MaxX As Single, ByRef MaxY As Single, ByRef MaxZ As Single)


        ' Each bound is multiplied by its axis scale. Position is not applied. With scale 1, the
        ' default, each result is the raw bound. A negative scale swaps order: MinX = -1, MaxX =
        ' 3, ScaleX = -2 gives MinX = 2, MaxX = -6. Callers needing min <= max must reorder.
        MinX = Me.msngMinX * Me.msngScaleX
        MinY = Me.msngMinY * Me.msngScaleY
        MinZ = Me.msngMinZ * Me.msngScaleZ
        MaxX = Me.msngMaxX * Me.msngScaleX
        MaxY = Me.msngMaxY * Me.msngScaleY
        MaxZ = Me.msngMaxZ * Me.msngScaleZ
    End Sub
    ''' <summary>
    ''' Returns the stored extents as they are, with neither scale nor position applied.
    ''' GetScaledBounds returns the same extents multiplied by each axis scale.
    ''' </summary>
    Public Sub GetBounds(ByRef MinX As Single, ByRef MinY As Single, ByRef MinZ As Single, _
        ByRef MaxX As Single, ByRef MaxY As Single, ByRef MaxZ As Single) Implements xSceneLookUp.IEntry.GetBounds
        MinX = Me.msngMinX
        MinY = Me.msngMinY
        MinZ = Me.msngMinZ
        MaxX = Me.msngMaxX
        MaxY = Me.msngMaxY
        MaxZ = Me.msngMaxZ
    End Sub

    ''' <summary>
    ''' Shrink-only mirror of MaxX: a larger Value is replaced by the current minimum. With MinX =
    ''' -2, assigning 1 leaves -2 stored, while assigning -4 stores -4 and raises the events with -2
    ''' and -4.
    ''' </summary>
    Public Property MinX() As Single Implements xSceneLookUp.IEntry.MinX
        Get
            Return msngMinX
        End Get
        Set(ByVal Value As Single)
            If msngMinX = Value Then Exit Property

            If Value > msngMinX Then Value = msngMinX

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeMinXChange(Cancel, msngMinX, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngMinX
            msngMinX = Value

            Try
                RaiseEvent MinXChanged(OldValue, msngMinX)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Same shrink-only rule as MinX, applied to Y.
    ''' </summary>
    Public Property MinY() As Single Implements xSceneLookUp.IEntry.MinY
        Get
            Return msngMinY
        End Get
        Set(ByVal Value As Single)
            If msngMinY = Value Then Exit Property

            If Value > msngMinY Then Value = msngMinY

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeMinYChange(Cancel, msngMinY, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngMinY
            msngMinY = Value

            Try
                RaiseEvent MinYChanged(OldValue, msngMinY)
            Catch

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same grow-only rule as MaxX, applied to Z.
    ''' </summary>
    Public Property MaxZ() As Single Implements xSceneLookUp.IEntry.MaxZ
        Get
            Return msngMaxZ
        End Get
        Set(ByVal Value As Single)
            If msngMaxZ = Value Then Exit Property

            If Value < msngMaxZ Then Value = msngMaxZ

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeMaxZChange(Cancel, msngMaxZ, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngMaxZ
            msngMaxZ = Value

            Try
                RaiseEvent MaxZChanged(OldValue, msngMaxZ)
            Catch

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Same shrink-only rule as MinX, applied to Z.
    ''' </summary>
    Public Property MinZ() As Single Implements xSceneLookUp.IEntry.MinZ
        Get
            Return msngMinZ
        End Get
        Set(ByVal Value As Single)
            If msngMinZ = Value Then Exit Property

            If Value > msngMinZ Then Value = msngMinZ

            Dim Cancel As Boolean = False
            Try
                RaiseEvent BeforeMinZChange(Cancel, msngMinZ, Value)
            Catch

            End Try
            If Cancel Then Exit Property

            Dim OldValue As Single = msngMinZ
            msngMinZ = Value

            Try
                RaiseEvent MinZChanged(OldValue, msngMinZ)
            Catch

            End Try
        End Set
    End Property

#End Region
#Region " IEntry Members "

    ''' <summary>
    ''' Private explicit implementation of IEntry.PositionX that forwards to the public property. A
    ''' set through the interface therefore runs the full setter sequence, raises both the IEntity
    ''' and IEntry events, and can be cancelled from either side.
    ''' </summary>
    Private Property PositionX_xSceneLookUp_IEntry() As Single Implements xSceneLookUp.IEntry.PositionX
        Get
            Return PositionX
        End Get
        Set(ByVal Value As Single)
            PositionX = Value
        End Set
    End Property

    ''' <summary>
    ''' Same forwarding as the X member, applied to PositionY.
    ''' </summary>
    Private Property PositionY_xSceneLookUp_IEntry() As Single Implements xSceneLookUp.IEntry.PositionY
        Get
            Return PositionY
        End Get
        Set(ByVal Value As Single)
            PositionY = Value
        End Set
    End Property

    ''' <summary>
    ''' Same forwarding as the X member, applied to PositionZ.
    ''' </summary>
    Private Property PositionZ_xSceneLookUp_IEntry() As Single Implements xSceneLookUp.IEntry.PositionZ
        Get
            Return PositionZ
        End Get
        Set(ByVal value As Single)
            PositionZ = value
        End Set
    End Property

#End Region
End Class
