' Holds a scene object's position, axis, rotation, scale, mesh and name, plus an X/Y/Z bounding
' range. Each value has a property whose setter first raises a cancellable Before event. If no
' handler cancels, the setter stores the value and raises a Changed event with the old and new
' values. The class serves two xSceneLookUp interfaces: IEntity for the transform, mesh and name,
' and IEntry for the bounds and a second, privately implemented view of the position. Position
' writes made through either interface run the same public setter, so both interfaces' events fire
' for every position change, while the bound setters only let the range widen.
Imports xSceneLookUp

''' <summary>
''' Implements both interfaces on one object, so a caller holding it as IEntity and one holding it
''' as IEntry read and write the same position fields and hear the same position changes.
''' </summary>
Public Class Entity : Implements IEntity : Implements IEntry
#Region "IEntity"
    ''' <summary>
    ''' Each Changed event receives the value held before the assignment and the value just stored,
    ''' and is raised only after the backing field already holds the new value.
    ''' </summary>
    Public Event AxisXChanged(OldValue As Single, NewValue As Single) Implements IEntity.AxisXChanged
    Public Event AxisYChanged(OldValue As Single, NewValue As Single) Implements IEntity.AxisYChanged
    Public Event AxisZChanged(OldValue As Single, NewValue As Single) Implements IEntity.AxisZChanged
    ''' <summary>
    ''' Cancel is passed ByRef, so every handler attached to a Before event works on the setter's
    ''' own flag; a later handler sees, and may overwrite, what an earlier handler set.
    ''' </summary>
    Public Event BeforeAxisXChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforeAxisXChange
    Public Event BeforeAxisYChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforeAxisYChange
    Public Event BeforeAxisZChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforeAxisZChange
    Public Event BeforePositionXChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforePositionXChange
    Public Event BeforePositionYChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforePositionYChange
    Public Event BeforePositionZChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforePositionZChange
    Public Event BeforeRotationXChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforeRotationXChange
    Public Event BeforeRotationYChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforeRotationYChange
    Public Event BeforeRotationZChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforeRotationZChange
    Public Event BeforeScaleXChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforeScaleXChange
    Public Event BeforeScaleYChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforeScaleYChange
    Public Event BeforeScaleZChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntity.BeforeScaleZChange
    Public Event PositionXChanged(OldValue As Single, NewValue As Single) Implements IEntity.PositionXChanged
    Public Event PositionYChanged(OldValue As Single, NewValue As Single) Implements IEntity.PositionYChanged
    Public Event PositionZChanged(OldValue As Single, NewValue As Single) Implements IEntity.PositionZChanged
    Public Event RotationXChanged(OldValue As Single, NewValue As Single) Implements IEntity.RotationXChanged
    Public Event RotationYChanged(OldValue As Single, NewValue As Single) Implements IEntity.RotationYChanged
    Public Event RotationZChanged(OldValue As Single, NewValue As Single) Implements IEntity.RotationZChanged
    Public Event ScaleXChanged(OldValue As Single, NewValue As Single) Implements IEntity.ScaleXChanged
    Public Event ScaleYChanged(OldValue As Single, NewValue As Single) Implements IEntity.ScaleYChanged
    Public Event ScaleZChanged(OldValue As Single, NewValue As Single) Implements IEntity.ScaleZChanged
    Public Event BeforeMeshChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String) Implements IEntity.BeforeMeshChange
    Public Event BeforeNameChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String) Implements IEntity.BeforeNameChange
    Public Event MeshChanged(ByVal OldValue As String, ByVal NewValue As String) Implements IEntity.MeshChanged
    Public Event NameChanged(ByVal OldValue As String, ByVal NewValue As String) Implements IEntity.NameChanged
    ''' <summary>
    ''' Backing fields for the IEntity properties. Being Protected Friend, they can be written
    ''' directly by derived classes or code in the same assembly, which skips every Before and
    ''' Changed event; all Single fields start at 0 and both strings start as Nothing.
    ''' </summary>
    Protected Friend msngPositionX As Single
    Protected Friend msngPositionY As Single
    Protected Friend msngPositionZ As Single
    Protected Friend msngAxisX As Single
    Protected Friend msngAxisY As Single
    Protected Friend msngAxisZ As Single
    Protected Friend msngRotationX As Single
    Protected Friend msngRotationY As Single
    Protected Friend msngRotationZ As Single
    Protected Friend msngScaleX As Single
    Protected Friend msngScaleY As Single
    Protected Friend msngScaleZ As Single
    Protected Friend mstrName As String
    Protected Friend mstrMesh As String

    ''' <summary>
    ''' Overridable, and also the target of the private IEntry PositionX below, so an override here
    ''' changes what both interfaces read and write.
    ''' </summary>
    Public Overridable Property PositionX() As Single Implements IEntity.PositionX
        Get
            Return msngPositionX
        End Get
        Set(ByVal value As Single)
            ' The flag starts False, and only a Before handler can make the write be skipped.
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            ' The empty Catch discards any exception a handler throws, so a failing subscriber
            ' neither aborts the setter nor stops the steps after it.
            Try
                RaiseEvent BeforePositionXChange(blnCancel, msngPositionX, value)
            Catch
            End Try
            Try
                ' The IEntry Before event gets the same flag after the IEntity handlers have run,
                ' so a cancel from either group of subscribers stops the write. There is no
                ' equality test, so assigning the current value still raises every event.
                RaiseEvent BeforePositionXChange_IEntry(blnCancel, msngPositionX, value)
            Catch
            End Try
            ' On cancel, nothing is stored and neither interface's Changed event fires.
            If blnCancel = True Then Exit Property
            ' The old value is captured before assignment so Changed handlers get the pair: going
            ' from 1.5 to 4 raises (1.5, 4), and reading PositionX inside that handler already
            ' returns 4.
            sngOld = msngPositionX
            msngPositionX = value
            Try
                RaiseEvent PositionXChanged(sngOld, value)
            Catch
            End Try
            Try
                ' IEntity subscribers are notified before IEntry subscribers; if one of them
                ' writes PositionX again, this setter re-enters and runs fully before IEntry hears
                ' of the first change.
                RaiseEvent PositionXChanged_IEntry(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Same sequence as PositionX, applied to the Y field and its paired IEntity and IEntry events.
    ''' </summary>
    Public Overridable Property PositionY() As Single Implements IEntity.PositionY
        Get
            Return msngPositionY
        End Get
        Set(ByVal value As Single)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            Try
                RaiseEvent BeforePositionYChange(blnCancel, msngPositionY, value)
            Catch
            End Try
            Try
                RaiseEvent BeforePositionYChange_IEntry(blnCancel, msngPositionY, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            sngOld = msngPositionY
            msngPositionY = value
            Try
                RaiseEvent PositionYChanged(sngOld, value)
            Catch
            End Try
            Try
                RaiseEvent PositionYChanged_IEntry(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Same sequence as PositionX, applied to the Z field and its paired IEntity and IEntry events.
    ''' </summary>
    Public Overridable Property PositionZ() As Single Implements IEntity.PositionZ
        Get
            Return msngPositionZ
        End Get
        Set(ByVal value As Single)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            Try
                RaiseEvent BeforePositionZChange(blnCancel, msngPositionZ, value)
            Catch
            End Try
            Try
                RaiseEvent BeforePositionZChange_IEntry(blnCancel, msngPositionZ, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            sngOld = msngPositionZ
            msngPositionZ = value
            Try
                RaiseEvent PositionZChanged(sngOld, value)
            Catch
            End Try
            Try
                RaiseEvent PositionZChanged_IEntry(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Axis, scale and rotation setters follow the position pattern but belong only to IEntity, so
    ''' each raises one Before and one Changed event.
    ''' </summary>
    Public Overridable Property AxisX() As Single Implements IEntity.AxisX
        Get
            Return msngAxisX
        End Get
        Set(ByVal value As Single)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            Try
                RaiseEvent BeforeAxisXChange(blnCancel, msngAxisX, value)
            Catch
            End Try
            ' A cancel leaves msngAxisX as it was and suppresses AxisXChanged.
            If blnCancel = True Then Exit Property
            sngOld = msngAxisX
            msngAxisX = value
            Try
                RaiseEvent AxisXChanged(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    Public Overridable Property AxisY() As Single Implements IEntity.AxisY
        Get
            Return msngAxisY
        End Get
        Set(ByVal value As Single)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            Try
                RaiseEvent BeforeAxisYChange(blnCancel, msngAxisY, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            sngOld = msngAxisY
            msngAxisY = value
            Try
                RaiseEvent AxisYChanged(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    Public Overridable Property AxisZ() As Single Implements IEntity.AxisZ
        Get
            Return msngAxisZ
        End Get
        Set(ByVal value As Single)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            Try
                RaiseEvent BeforeAxisZChange(blnCancel, msngAxisZ, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            sngOld = msngAxisZ
            msngAxisZ = value
            Try
                RaiseEvent AxisZChanged(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' No range check is made, so zero or negative scale values are stored as given unless a
    ''' handler cancels.
    ''' </summary>
    Public Overridable Property ScaleX() As Single Implements IEntity.ScaleX
        Get
            Return msngScaleX
        End Get
        Set(ByVal value As Single)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            Try
                RaiseEvent BeforeScaleXChange(blnCancel, msngScaleX, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            sngOld = msngScaleX
            msngScaleX = value
            Try
                RaiseEvent ScaleXChanged(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    Public Overridable Property ScaleY() As Single Implements IEntity.ScaleY
        Get
            Return msngScaleY
        End Get
        Set(ByVal value As Single)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            Try
                RaiseEvent BeforeScaleYChange(blnCancel, msngScaleY, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            sngOld = msngScaleY
            msngScaleY = value
            Try
                RaiseEvent ScaleYChanged(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    Public Overridable Property ScaleZ() As Single Implements IEntity.ScaleZ
        Get
            Return msngScaleZ
        End Get
        Set(ByVal value As Single)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            Try
                RaiseEvent BeforeScaleZChange(blnCancel, msngScaleZ, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            sngOld = msngScaleZ
            msngScaleZ = value
            Try
                RaiseEvent ScaleZChanged(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' The value is stored as passed; nothing here wraps or normalises the angle, so 370 stays 370.
    ''' </summary>
    Public Overridable Property RotationX() As Single Implements IEntity.RotationX
        Get
            Return msngRotationX
        End Get
        Set(ByVal value As Single)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            Try
                RaiseEvent BeforeRotationXChange(blnCancel, msngRotationX, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            sngOld = msngRotationX
            msngRotationX = value
            Try
                RaiseEvent RotationXChanged(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    Public Overridable Property RotationY() As Single Implements IEntity.RotationY
        Get
            Return msngRotationY
        End Get
        Set(ByVal value As Single)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            Try
                RaiseEvent BeforeRotationYChange(blnCancel, msngRotationY, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            sngOld = msngRotationY
            msngRotationY = value
            Try
                RaiseEvent RotationYChanged(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    Public Overridable Property RotationZ() As Single Implements IEntity.RotationZ
        Get
            Return msngRotationZ
        End Get
        Set(ByVal value As Single)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim sngOld As Single
            Try
                RaiseEvent BeforeRotationZChange(blnCancel, msngRotationZ, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            sngOld = msngRotationZ
            msngRotationZ = value
            Try
                RaiseEvent RotationZChanged(sngOld, value)
            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Not Overridable, unlike the numeric transform properties. Nothing or an empty string reaches
    ''' the Before handlers like any other value and is stored unless cancelled.
    ''' </summary>
    Public Property Mesh() As String Implements IEntity.Mesh
        Get
            Return mstrMesh
        End Get
        Set(ByVal value As String)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim strOld As String
            Try
                RaiseEvent BeforeMeshChange(blnCancel, mstrMesh, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            strOld = mstrMesh
            mstrMesh = value
            Try
                RaiseEvent MeshChanged(strOld, value)
            Catch
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same cancellable flow as Mesh; nothing here compares the name with other entities, so
    ''' duplicates are accepted.
    ''' </summary>
    Public Property Name() As String Implements IEntity.Name
        Get
            Return mstrName
        End Get
        Set(ByVal value As String)
            Dim blnCancel As Boolean
            blnCancel = False
            Dim strOld As String
            Try
                RaiseEvent BeforeNameChange(blnCancel, mstrName, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            strOld = mstrName
            mstrName = value
            Try
                RaiseEvent NameChanged(strOld, value)
            Catch
            End Try
        End Set
    End Property

#End Region

#Region "IEntry"
    ''' <summary>
    ''' The bound events belong only to IEntry. Their Changed events report the stored field, which
    ''' is the value after clamping.
    ''' </summary>
    Public Event BeforeMaxXChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntry.BeforeMaxXChange
    Public Event BeforeMaxYChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntry.BeforeMaxYChange
    Public Event BeforeMaxZChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntry.BeforeMaxZChange
    Public Event BeforeMinXChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntry.BeforeMinXChange
    Public Event BeforeMinYChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntry.BeforeMinYChange
    Public Event BeforeMinZChange(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements IEntry.BeforeMinZChange
    Public Event MaxXChanged(OldValue As Single, NewValue As Single) Implements IEntry.MaxXChanged
    Public Event MaxYChanged(OldValue As Single, NewValue As Single) Implements IEntry.MaxYChanged
    Public Event MaxZChanged(OldValue As Single, NewValue As Single) Implements IEntry.MaxZChanged
    Public Event MinXChanged(OldValue As Single, NewValue As Single) Implements IEntry.MinXChanged
    Public Event MinYChanged(OldValue As Single, NewValue As Single) Implements IEntry.MinYChanged
    Public Event MinZChanged(OldValue As Single, NewValue As Single) Implements IEntry.MinZChanged
    ''' <summary>
    ''' These private events implement IEntry's position events under separate names. IEntry
    ''' subscribers attach here, and IEntity subscribers attach to the public events of the same
    ''' shape; the position setters raise both sets.
    ''' </summary>
    Private Event BeforePositionXChange_IEntry(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements xSceneLookUp.IEntry.BeforePositionXChange
    Private Event BeforePositionYChange_IEntry(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements xSceneLookUp.IEntry.BeforePositionYChange
    Private Event BeforePositionZChange_IEntry(ByRef Cancel As Boolean, OldValue As Single, NewValue As Single) Implements xSceneLookUp.IEntry.BeforePositionZChange
    Private Event PositionXChanged_IEntry(OldValue As Single, NewValue As Single) Implements xSceneLookUp.IEntry.PositionXChanged
    Private Event PositionYChanged_IEntry(OldValue As Single, NewValue As Single) Implements xSceneLookUp.IEntry.PositionYChanged
    Private Event PositionZChanged_IEntry(OldValue As Single, NewValue As Single) Implements xSceneLookUp.IEntry.PositionZChanged


    ''' <summary>
    ''' The bound fields start at 0. Through the setters below, MinX can only fall and MaxX can only
    ''' rise, so each range keeps containing 0 unless the fields are written directly.
    ''' </summary>
    Protected Friend msngMinY As Single
    Protected Friend msngMaxX As Single
    Protected Friend msngMaxY As Single
    Protected Friend msngMinX As Single
    Protected Friend msngMaxZ As Single
    Protected Friend msngMinZ As Single
    ''' <summary>
    ''' This setter only lets MaxX grow, which keeps an already recorded upper bound from shrinking.
    ''' </summary>
    Public Property MaxX() As Single Implements xSceneLookUp.IEntry.MaxX
        Get
            Return msngMaxX
        End Get
        Set(ByVal value As Single)
            ' An equal value returns before any event is raised.
            If msngMaxX = value Then Exit Property
            ' A smaller value is lifted to the current maximum and the write goes on with old and
            ' new equal. With MaxX at 5, setting 3 raises BeforeMaxXChange(…, 5, 5) and
            ' MaxXChanged(5, 5), and 5 stays stored.
            If value < msngMaxX Then value = msngMaxX
            Dim blnCancel As Boolean
            blnCancel = False
            Try
                RaiseEvent BeforeMaxXChange(blnCancel, msngMaxX, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            Dim sngOld As Single
            sngOld = msngMaxX
            msngMaxX = value
            Try
                ' Passing the field rather than value reports exactly what was stored.
                RaiseEvent MaxXChanged(sngOld, msngMaxX)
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
        Set(ByVal value As Single)
            If msngMaxY = value Then Exit Property
            If value < msngMaxY Then value = msngMaxY
            Dim blnCancel As Boolean
            blnCancel = False
            Try
                RaiseEvent BeforeMaxYChange(blnCancel, msngMaxY, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            Dim sngOld As Single
            sngOld = msngMaxY
            msngMaxY = value
            Try
                RaiseEvent MaxYChanged(sngOld, msngMaxY)
            Catch
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This setter only lets MinX shrink, the mirror image of MaxX.
    ''' </summary>
    Public Property MinX() As Single Implements xSceneLookUp.IEntry.MinX
        Get
            Return msngMinX
        End Get
        Set(ByVal value As Single)
            ' A NaN fails this equality test and the comparison below, so it passes unclamped and
            ' is stored.
            If msngMinX = value Then Exit Property
            ' A larger value is pulled down to the current minimum. With MinX at -2, setting 1
            ' becomes -2 and raises events with equal old and new values, while setting -7 passes
            ' and stores -7.
            If value > msngMinX Then value = msngMinX
            Dim blnCancel As Boolean
            blnCancel = False
            Try
                RaiseEvent BeforeMinXChange(blnCancel, msngMinX, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            Dim sngOld As Single
            sngOld = msngMinX
            msngMinX = value
            Try
                RaiseEvent MinXChanged(sngOld, msngMinX)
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
        Set(ByVal value As Single)
            If msngMinY = value Then Exit Property
            If value > msngMinY Then value = msngMinY
            Dim blnCancel As Boolean
            blnCancel = False
            Try
                RaiseEvent BeforeMinYChange(blnCancel, msngMinY, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            Dim sngOld As Single
            sngOld = msngMinY
            msngMinY = value
            Try
                RaiseEvent MinYChanged(sngOld, msngMinY)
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
        Set(ByVal value As Single)
            If msngMaxZ = value Then Exit Property
            If value < msngMaxZ Then value = msngMaxZ
            Dim blnCancel As Boolean
            blnCancel = False
            Try
                RaiseEvent BeforeMaxZChange(blnCancel, msngMaxZ, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            Dim sngOld As Single
            sngOld = msngMaxZ
            msngMaxZ = value
            Try
                RaiseEvent MaxZChanged(sngOld, msngMaxZ)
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
        Set(ByVal value As Single)
            If msngMinZ = value Then Exit Property
            If value > msngMinZ Then value = msngMinZ
            Dim blnCancel As Boolean
            blnCancel = False
            Try
                RaiseEvent BeforeMinZChange(blnCancel, msngMinZ, value)
            Catch
            End Try
            If blnCancel = True Then Exit Property
            Dim sngOld As Single
            sngOld = msngMinZ
            msngMinZ = value
            Try
                RaiseEvent MinZChanged(sngOld, msngMinZ)
            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Private, so this view is reached only through an IEntry reference. It forwards to the public
    ''' PositionX, so any override and both interfaces' events apply to writes made through IEntry.
    ''' </summary>
    Private Property PositionX_IEntry() As Single Implements xSceneLookUp.IEntry.PositionX
        Get
            Return PositionX
        End Get
        Set(ByVal value As Single)
            PositionX = value
        End Set
    End Property
    ''' <summary>
    ''' Forwards to PositionY the same way, so an IEntry write raises both IEntity and IEntry
    ''' events.
    ''' </summary>
    Private Property PositionY_IEntry() As Single Implements xSceneLookUp.IEntry.PositionY
        Get
            Return PositionY
        End Get
        Set(ByVal value As Single)
            PositionY = value

        End Set
    End Property
    ''' <summary>
    ''' Forwards to PositionZ the same way, so an IEntry write raises both IEntity and IEntry
    ''' events.
    ''' </summary>
    Private Property PositionZ_IEntry() As Single Implements xSceneLookUp.IEntry.PositionZ
        Get
            Return PositionZ
        End Get
        Set(ByVal value As Single)
            PositionZ = value
        End Set
    End Property
#End Region

End Class
