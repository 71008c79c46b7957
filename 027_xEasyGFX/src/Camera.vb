' Models a scene camera that holds a position, a look-at point, an orientation vector, a field of
' view and near and far plane distances. Every setter runs the same guarded sequence: it builds a
' change argument holding the current and proposed values, raises a Before event that handlers can
' cancel, stores the argument's NewValue, then raises an After event with the stored value.
' Exceptions thrown by any handler are swallowed at both steps. Whole-vector setters and per-axis
' setters raise separate event pairs, so neither kind of change fires the other's events.
Imports CommonEventArgs
Imports CommonBaseTypes

''' <summary>
''' Builds on SceneEntityBase and adds only camera state and its change notifications; it computes
''' no view or projection itself.
''' </summary>
Public Class Camera
    Inherits SceneEntityBase

#Region " Event definitions "

    ''' <summary>
    ''' Per-axis events: the Before event gets a SingleChangeEventArgs built from the old and
    ''' proposed component, and the After event gets a SingleEventArgs with the component as stored.
    ''' </summary>
    Public Event AfterPositionXChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforePositionXChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

    Public Event AfterPositionYChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforePositionYChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

    Public Event AfterPositionZChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforePositionZChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

    Public Event AfterLookAtXChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeLookAtXChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

    Public Event AfterLookAtYChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeLookAtYChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

    Public Event AfterLookAtZChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeLookAtZChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

    Public Event AfterOrientationXChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeOrientationXChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

    Public Event AfterOrientationYChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeOrientationYChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

    Public Event AfterOrientationZChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeOrientationZChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

#End Region

#Region " SimpleChangeProperties "

    ''' <summary>
    ''' Whole-vector events fire only when Position, LookAt or Orientation is assigned as a whole,
    ''' never when a single X, Y or Z component is set.
    ''' </summary>
    Public Event AfterPositionChange(ByVal sender As Object, ByVal e As VectorObjectEventArgs)
    Public Event BeforePositionChange(ByVal sender As Object, ByVal e As VectorObjectChangeEventArgs)

    Public Event AfterLookAtChange(ByVal sender As Object, ByVal e As VectorObjectEventArgs)
    Public Event BeforeLookAtChange(ByVal sender As Object, ByVal e As VectorObjectChangeEventArgs)

    Public Event AfterOrientationChange(ByVal sender As Object, ByVal e As VectorObjectEventArgs)
    Public Event BeforeOrientationChange(ByVal sender As Object, ByVal e As VectorObjectChangeEventArgs)

    ''' <summary>
    ''' Lens events follow the same Before/After pairing, with Single payloads for the field of view
    ''' and the two plane distances.
    ''' </summary>
    Public Event AfterNearPlaneChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeNearPlaneChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

    Public Event AfterFarPlaneChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeFarPlaneChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

    Public Event AfterFOVChange(ByVal sender As Object, ByVal e As SingleEventArgs)
    Public Event BeforeFOVChange(ByVal sender As Object, ByVal e As SingleChangeEventArgs)

    ''' <summary>
    ''' Protected Friend lets derived classes and code in the same assembly write these fields
    ''' directly, and such writes raise none of the Before or After events.
    ''' </summary>
    Protected Friend mobjPosition As New VectorObject
    Protected Friend mobjLookAt As New VectorObject
    Protected Friend mobjOrientation As New VectorObject
    ''' <summary>
    ''' The default is the Single nearest to pi/2; no unit or range is enforced anywhere in this
    ''' class.
    ''' </summary>
    Protected Friend msngFOV As Single = 1.5707964F
    ''' <summary>
    ''' The near and far defaults give a 1 to 10000 depth span until changed; the setters below keep
    ''' no ordering between the two.
    ''' </summary>
    Protected Friend msngNearPlane As Single = 1
    Protected Friend msngFarPlane As Single = 10000

#End Region

#Region " Properties "

    ''' <summary>
    ''' The setter is the template that every property below repeats with its own field and event
    ''' pair.
    ''' </summary>
    Public Property FieldOfView() As Single
        Get
            Return Me.msngFOV
        End Get
        Set(ByVal value As Single)
            ' The current value is captured before any handler runs, so Before handlers always see
            ' the value that was in effect when the setter was called.
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.msngFOV, value)
            Try
                ' A handler that throws is ignored, but under normal multicast delegate invocation
                ' the exception also skips any handlers after it for this raise, and a Cancel set
                ' before the throw still applies.
                RaiseEvent BeforeFOVChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            ' A cancelled change returns early, leaving the field untouched and raising no After
            ' event.
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                ' The stored value is read back from NewValue rather than from value, so whatever
                ' NewValue holds after the Before handlers run is what is kept.
                Me.msngFOV = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    ' The After payload is built from the field just assigned, so listeners
                    ' receive the value actually kept, not the one the caller passed.
                    RaiseEvent AfterFOVChange(Me, New SingleEventArgs(Me.msngFOV))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' No range check is made here; rejecting, for example, a negative or zero distance is left to
    ''' a BeforeNearPlaneChange handler setting Cancel.
    ''' </summary>
    Public Property NearPlane() As Single
        Get
            Return Me.msngNearPlane
        End Get
        Set(ByVal value As Single)
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.msngNearPlane, value)
            Try
                RaiseEvent BeforeNearPlaneChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.msngNearPlane = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterNearPlaneChange(Me, New SingleEventArgs(Me.msngNearPlane))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Example: with the default 10000, setting 500 builds an argument with old 10000 and new 500;
    ''' if no handler cancels, msngFarPlane becomes 500 and AfterFarPlaneChange reports 500.
    ''' </summary>
    Public Property FarPlane() As Single
        Get
            Return Me.msngFarPlane
        End Get
        Set(ByVal value As Single)
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.msngFarPlane, value)
            Try
                RaiseEvent BeforeFarPlaneChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.msngFarPlane = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterFarPlaneChange(Me, New SingleEventArgs(Me.msngFarPlane))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning a whole vector swaps the stored field for NewValue and raises only the Orientation
    ''' events, so listeners on OrientationX, Y or Z are not told even if every component differs.
    ''' </summary>
    Public Property Orientation() As VectorObject
        Get
            Return Me.mobjOrientation
        End Get
        Set(ByVal value As VectorObject)
            ' The argument is built from the vector currently held and the vector being assigned,
            ' so a Before handler can compare the two before deciding.
            Dim objPreviousCancelEventArgs As New VectorObjectChangeEventArgs(Me.mobjOrientation, value)
            Try
                RaiseEvent BeforeOrientationChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.mobjOrientation = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterOrientationChange(Me, New VectorObjectEventArgs(Me.mobjOrientation))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' The per-axis setter writes into the currently held orientation vector rather than assigning
    ''' a new one, and raises only the X events, not AfterOrientationChange.
    ''' </summary>
    Public Property OrientationX() As Single
        Get
            Return Me.mobjOrientation.X
        End Get
        Set(ByVal value As Single)
            ' Reading X here needs mobjOrientation to be set; assigning Orientation to Nothing
            ' would make this and the other component accessors fail.
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.mobjOrientation.X, value)
            Try
                RaiseEvent BeforeOrientationXChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.mobjOrientation.X = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterOrientationXChange(Me, New SingleEventArgs(Me.mobjOrientation.X))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same per-axis sequence as OrientationX, applied to the Y component.
    ''' </summary>
    Public Property OrientationY() As Single
        Get
            Return Me.mobjOrientation.Y
        End Get
        Set(ByVal value As Single)
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.mobjOrientation.Y, value)
            Try
                RaiseEvent BeforeOrientationYChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.mobjOrientation.Y = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterOrientationYChange(Me, New SingleEventArgs(Me.mobjOrientation.Y))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same per-axis sequence, applied to the Z component.
    ''' </summary>
    Public Property OrientationZ() As Single
        Get
            Return Me.mobjOrientation.Z
        End Get
        Set(ByVal value As Single)
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.mobjOrientation.Z, value)
            Try
                RaiseEvent BeforeOrientationZChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.mobjOrientation.Z = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterOrientationZChange(Me, New SingleEventArgs(Me.mobjOrientation.Z))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' The LookAt point is stored independently of Position; nothing here derives a direction from
    ''' the two or keeps them distinct.
    ''' </summary>
    Public Property LookAt() As VectorObject
        Get
            Return Me.mobjLookAt
        End Get
        Set(ByVal value As VectorObject)
            Dim objPreviousCancelEventArgs As New VectorObjectChangeEventArgs(Me.mobjLookAt, value)
            Try
                RaiseEvent BeforeLookAtChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                ' The field takes the argument's NewValue, so a Before handler can make the camera
                ' keep a different vector than the one assigned.
                Me.mobjLookAt = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterLookAtChange(Me, New VectorObjectEventArgs(Me.mobjLookAt))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Writes the component into the currently held look-at vector and raises only the LookAtX
    ''' events.
    ''' </summary>
    Public Property LookAtX() As Single
        Get
            Return Me.mobjLookAt.X
        End Get
        Set(ByVal value As Single)
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.mobjLookAt.X, value)
            Try
                RaiseEvent BeforeLookAtXChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.mobjLookAt.X = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterLookAtXChange(Me, New SingleEventArgs(Me.mobjLookAt.X))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same per-axis sequence as LookAtX, applied to the Y component.
    ''' </summary>
    Public Property LookAtY() As Single
        Get
            Return Me.mobjLookAt.Y
        End Get
        Set(ByVal value As Single)
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.mobjLookAt.Y, value)
            Try
                RaiseEvent BeforeLookAtYChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.mobjLookAt.Y = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterLookAtYChange(Me, New SingleEventArgs(Me.mobjLookAt.Y))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same per-axis sequence, applied to the Z component.
    ''' </summary>
    Public Property LookAtZ() As Single
        Get
            Return Me.mobjLookAt.Z
        End Get
        Set(ByVal value As Single)
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.mobjLookAt.Z, value)
            Try
                RaiseEvent BeforeLookAtZChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.mobjLookAt.Z = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterLookAtZChange(Me, New SingleEventArgs(Me.mobjLookAt.Z))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Replacing the position raises BeforePositionChange and AfterPositionChange only; per-axis
    ''' position listeners see nothing.
    ''' </summary>
    Public Property Position() As VectorObject
        Get
            Return Me.mobjPosition
        End Get
        Set(ByVal value As VectorObject)
            Dim objPreviousCancelEventArgs As New VectorObjectChangeEventArgs(Me.mobjPosition, value)
            Try
                RaiseEvent BeforePositionChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                ' After this line the getter returns the vector held in NewValue, which is also
                ' the one later PositionX, Y and Z writes will modify.
                Me.mobjPosition = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterPositionChange(Me, New VectorObjectEventArgs(Me.mobjPosition))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Example: with X at 0, setting 5 raises BeforePositionXChange with old 0 and new 5; unless
    ''' cancelled, X becomes 5 and AfterPositionXChange reports 5.
    ''' </summary>
    Public Property PositionX() As Single
        Get
            Return Me.mobjPosition.X
        End Get
        Set(ByVal value As Single)
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.mobjPosition.X, value)
            Try
                RaiseEvent BeforePositionXChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.mobjPosition.X = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterPositionXChange(Me, New SingleEventArgs(Me.mobjPosition.X))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same per-axis sequence as PositionX, applied to the Y component.
    ''' </summary>
    Public Property PositionY() As Single
        Get
            Return Me.mobjPosition.Y
        End Get
        Set(ByVal value As Single)
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.mobjPosition.Y, value)
            Try
                RaiseEvent BeforePositionYChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.mobjPosition.Y = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    RaiseEvent AfterPositionYChange(Me, New SingleEventArgs(Me.mobjPosition.Y))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same per-axis sequence, applied to the Z component; like the others it leaves the
    ''' whole-vector events silent.
    ''' </summary>
    Public Property PositionZ() As Single
        Get
            Return Me.mobjPosition.Z
        End Get
        Set(ByVal value As Single)
            Dim objPreviousCancelEventArgs As New SingleChangeEventArgs(Me.mobjPosition.Z, value)
            Try
                RaiseEvent BeforePositionZChange(Me, objPreviousCancelEventArgs)
            Catch
            End Try
            If objPreviousCancelEventArgs.Cancel Then
                objPreviousCancelEventArgs = Nothing
                Return
            Else
                Me.mobjPosition.Z = objPreviousCancelEventArgs.NewValue
                objPreviousCancelEventArgs = Nothing
                Try
                    ' As in every setter, an exception from an After handler is swallowed, so the
                    ' new component stays stored even if a listener fails.
                    RaiseEvent AfterPositionZChange(Me, New SingleEventArgs(Me.mobjPosition.Z))
                Catch
                End Try
            End If
        End Set
    End Property

#End Region

End Class
