''' <summary>
''' An axis-aligned 3D box defined by a minimum and maximum on X, Y and Z, plus a collision style
''' that defaults to KeepOutside. The constructors swap any reversed pair so that each minimum
''' starts no greater than its maximum. Each coordinate setter clamps the request against the
''' opposite bound and raises a cancellable Before event whose handlers may replace the value. It
''' then clamps again, stores the result, and raises an After event with the stored value. Style
''' follows the same Before/After sequence without clamping, and exceptions thrown by any handler
''' are caught and discarded.
''' </summary>
Public Class CollisionBox3D
    Implements ICollisionBox3D

    ''' <summary>
    ''' The bound fields are Protected Friend, so subclasses and code in the same assembly can write
    ''' them directly, skipping both the clamping and the change events.
    ''' </summary>
    Protected Friend msngMinY As Single
    Protected Friend msngMaxX As Single
    Protected Friend msngMaxY As Single
    Protected Friend msngMinX As Single
    Protected Friend msngMaxZ As Single
    Protected Friend msngMinZ As Single
    ''' <summary>
    ''' Holds the current collision style, which the parameterless constructor sets to KeepOutside
    ''' and the Style-taking constructors then replace.
    ''' </summary>
    Protected Friend mintStyle As CollisionStyle

    ''' <summary>
    ''' Every other constructor chains here, so KeepOutside is applied first; the bounds keep the
    ''' Single default of zero, making a degenerate box at the origin until they are set.
    ''' </summary>
    Public Sub New()
        mintStyle = CollisionStyle.KeepOutside
    End Sub

    ''' <summary>
    ''' Writes the fields directly rather than through the properties, so no events are raised and
    ''' the setters' clamping is not applied; the per-axis swaps below give the ordering instead.
    ''' </summary>
    Public Sub New(ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
        Me.New()

        msngMinY = MinY
        msngMaxX = MaxX
        msngMaxY = MaxY
        msngMinX = MinX
        msngMaxZ = MaxZ
        msngMinZ = MinZ

        Dim sngTemp As Single

        ' For example, MinX 5 and MaxX 2 are stored as MinX 2 and MaxX 5, so argument order does
        ' not matter for any axis.
        If msngMinX > msngMaxX Then
            sngTemp = msngMaxX
            msngMaxX = msngMinX
            msngMinX = sngTemp
        End If

        If msngMinY > msngMaxY Then
            sngTemp = msngMaxY
            msngMaxY = msngMinY
            msngMinY = sngTemp
        End If

        If msngMinZ > msngMaxZ Then
            sngTemp = msngMaxZ
            msngMaxZ = msngMinZ
            msngMinZ = sngTemp
        End If
    End Sub

    ''' <summary>
    ''' Only the style changes here; all six bounds remain zero.
    ''' </summary>
    Public Sub New(ByVal Style As CollisionStyle)
        Me.New()

        mintStyle = Style
    End Sub

    ''' <summary>
    ''' Chains to the coordinate constructor so reversed bounds are swapped, then overrides the
    ''' KeepOutside default with the given style.
    ''' </summary>
    Public Sub New(ByVal Style As CollisionStyle, ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
        Me.New(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)

        mintStyle = Style
    End Sub

    ''' <summary>
    ''' Before events receive the old and proposed values and can set Cancel or change NewValue;
    ''' After events receive only the value that was finally stored.
    ''' </summary>
    Public Event AfterMaxYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMaxYChanged
    Public Event AfterMinXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMinXChanged
    Public Event AfterMinYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMinYChanged
    Public Event AfterMaxXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMaxXChanged
    Public Event BeforeMaxYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMaxYChanged
    Public Event BeforeMinXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMinXChanged
    Public Event BeforeMinYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMinYChanged
    Public Event BeforeMaxXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMaxXChanged
    Public Event AfterMaxZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMaxZChanged
    Public Event AfterMinZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMinZChanged
    Public Event BeforeMaxZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMaxZChanged
    Public Event BeforeMinZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMinZChanged
    Public Event BeforeStyleChanged(ByVal sender As Object, ByVal e As CollisionStyleChangedEventArgs) Implements ICollision.BeforeStyleChanged
    Public Event AfterStyleChanged(ByVal sender As Object, ByVal e As CollisionStyleEventArgs) Implements ICollision.AfterStyleChanged

    Public Property MaxX() As Single Implements ICollisionBox3D.MaxX
        Get
            MaxX = msngMaxX
        End Get

        Set(ByVal Value As Single)
            ' The first clamp means Before handlers see an already-valid proposal: with MinX 2, a
            ' request for MaxX 1 is offered to listeners as 2.
            If Value < msngMinX Then
                Value = msngMinX
            End If
            Dim e As New CommonEventArgs.SingleChangeEventArgs(msngMaxX, Value)
            ' A handler exception is swallowed, but e is still read afterwards, so a Cancel or
            ' NewValue set before the throw still takes effect.
            Try
                RaiseEvent BeforeMaxXChanged(Me, e)
            Catch

            End Try
            ' A cancelled change leaves the field untouched and raises no After event.
            If e.Cancel Then
                e = Nothing
                Exit Property
            End If
            ' A handler may have put any value in NewValue, so the second clamp restores the
            ' ordering: with MinX 2, a handler substituting 0 still results in MaxX 2.
            msngMaxX = e.NewValue()
            If msngMaxX < msngMinX Then
                msngMaxX = msngMinX
            End If
            e = Nothing
            Try
                ' There is no check that the value actually changed, so the After event fires even
                ' when the stored value equals the old one.
                RaiseEvent AfterMaxXChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxX))
            Catch

            End Try
        End Set
    End Property

    Public Property MaxY() As Single Implements ICollisionBox3D.MaxY
        Get
            MaxY = msngMaxY
        End Get

        Set(ByVal Value As Single)
            ' Same sequence as MaxX, applied to the Y axis against MinY.
            If Value < msngMinY Then
                Value = msngMinY
            End If
            Dim e As New CommonEventArgs.SingleChangeEventArgs(msngMaxY, Value)
            Try
                RaiseEvent BeforeMaxYChanged(Me, e)
            Catch

            End Try
            If e.Cancel Then
                e = Nothing
                Exit Property
            End If
            msngMaxY = e.NewValue()
            If msngMaxY < msngMinY Then
                msngMaxY = msngMinY
            End If
            e = Nothing
            Try
                RaiseEvent AfterMaxYChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxY))
            Catch

            End Try
        End Set
    End Property

    Public Property MinX() As Single Implements ICollisionBox3D.MinX
        Get
            MinX = msngMinX
        End Get

        Set(ByVal Value As Single)
            ' Mirror of MaxX: the minimum is capped at the maximum, so with MaxX 5 a request for
            ' MinX 7 becomes 5, giving a zero-width box on X.
            If Value > msngMaxX Then
                Value = msngMaxX
            End If
            Dim e As New CommonEventArgs.SingleChangeEventArgs(msngMinX, Value)
            Try
                RaiseEvent BeforeMinXChanged(Me, e)
            Catch

            End Try
            If e.Cancel Then
                e = Nothing
                Exit Property
            End If
            msngMinX = e.NewValue()
            ' Re-applies the cap in case a Before handler replaced NewValue with something above
            ' MaxX.
            If msngMinX > msngMaxX Then
                msngMinX = msngMaxX
            End If
            e = Nothing
            Try
                RaiseEvent AfterMinXChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinX))
            Catch

            End Try
        End Set
    End Property

    Public Property MinY() As Single Implements ICollisionBox3D.MinY
        Get
            MinY = msngMinY
        End Get

        Set(ByVal Value As Single)
            ' Same sequence as MinX, applied to the Y axis against MaxY.
            If Value > msngMaxY Then
                Value = msngMaxY
            End If
            Dim e As New CommonEventArgs.SingleChangeEventArgs(msngMinY, Value)
            Try
                RaiseEvent BeforeMinYChanged(Me, e)
            Catch

            End Try
            If e.Cancel Then
                e = Nothing
                Exit Property
            End If
            msngMinY = e.NewValue()
            If msngMinY > msngMaxY Then
                msngMinY = msngMaxY
            End If
            e = Nothing
            Try
                RaiseEvent AfterMinYChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinY))
            Catch

            End Try
        End Set
    End Property

    Public Property MaxZ() As Single Implements ICollisionBox3D.MaxZ
        Get
            MaxZ = msngMaxZ
        End Get

        Set(ByVal Value As Single)
            ' Same sequence as MaxX, applied to the Z axis against MinZ.
            If Value < msngMinZ Then
                Value = msngMinZ
            End If
            Dim e As New CommonEventArgs.SingleChangeEventArgs(msngMaxZ, Value)
            Try
                RaiseEvent BeforeMaxZChanged(Me, e)
            Catch

            End Try
            If e.Cancel Then
                e = Nothing
                Exit Property
            End If
            msngMaxZ = e.NewValue()
            If msngMaxZ < msngMinZ Then
                msngMaxZ = msngMinZ
            End If
            e = Nothing
            Try
                RaiseEvent AfterMaxZChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxZ))
            Catch

            End Try
        End Set
    End Property

    Public Property MinZ() As Single Implements ICollisionBox3D.MinZ
        Get
            MinZ = msngMinZ
        End Get

        Set(ByVal Value As Single)
            ' Same sequence as MinX, applied to the Z axis against MaxZ.
            If Value > msngMaxZ Then
                Value = msngMaxZ
            End If
            Dim e As New CommonEventArgs.SingleChangeEventArgs(msngMinZ, Value)
            Try
                RaiseEvent BeforeMinZChanged(Me, e)
            Catch

            End Try
            If e.Cancel Then
                e = Nothing
                Exit Property
            End If
            msngMinZ = e.NewValue()
            If msngMinZ > msngMaxZ Then
                msngMinZ = msngMaxZ
            End If
            e = Nothing
            Try
                RaiseEvent AfterMinZChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinZ))
            Catch

            End Try
        End Set
    End Property

    Public Property Style() As CollisionStyle Implements ICollision.Style
        Get
            Style = mintStyle
        End Get

        Set(ByVal Value As CollisionStyle)
            ' Style has no opposite bound, so nothing is clamped before or after the Before event.
            Dim e As New CollisionStyleChangedEventArgs(mintStyle, Value)
            Try
                RaiseEvent BeforeStyleChanged(Me, e)
            Catch

            End Try
            If e.Cancel Then
                e = Nothing
                Exit Property
            End If
            ' Whatever value the handlers leave in NewValue is stored as is, with no range check
            ' on the enumeration.
            mintStyle = e.NewValue
            e = Nothing
            Try
                RaiseEvent AfterStyleChanged(Me, New CollisionStyleEventArgs(mintStyle))
            Catch

            End Try
        End Set
    End Property

End Class
