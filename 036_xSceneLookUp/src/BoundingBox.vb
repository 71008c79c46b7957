''' <summary>
''' Holds an axis-aligned three-dimensional box as six Single limits and keeps each minimum no
''' greater than the maximum on the same axis. The six-argument constructor swaps any reversed pair,
''' and each property setter clamps the requested value against the opposite limit of its axis.
''' Every setter raises a Before event whose handlers may cancel the change or replace the new
''' value, then stores and re-clamps the value and raises an After event with it. Exceptions thrown
''' by handlers of either event are caught and discarded, so a failing listener never stops the
''' update. Setting a limit to its current value returns at once and raises no events.
''' </summary>
Public Class BoundingBox
    Implements IBoundingBox
#Region " Variable Declarations "


#Region " Events "

#Region " Declarations "

    Public Event AfterMaxYChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleEventArgs) Implements IBoundingBox.AfterMaxYChanged
    Public Event AfterMinXChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleEventArgs) Implements IBoundingBox.AfterMinXChanged
    Public Event AfterMinYChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleEventArgs) Implements IBoundingBox.AfterMinYChanged
    Public Event AfterMaxXChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleEventArgs) Implements IBoundingBox.AfterMaxXChanged
    Public Event BeforeMaxYChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleChangeEventArgs) Implements IBoundingBox.BeforeMaxYChanged
    Public Event BeforeMinXChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleChangeEventArgs) Implements IBoundingBox.BeforeMinXChanged
    Public Event BeforeMinYChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleChangeEventArgs) Implements IBoundingBox.BeforeMinYChanged
    Public Event BeforeMaxXChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleChangeEventArgs) Implements IBoundingBox.BeforeMaxXChanged
    Public Event AfterMaxZChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleEventArgs) Implements IBoundingBox.AfterMaxZChanged
    Public Event AfterMinZChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleEventArgs) Implements IBoundingBox.AfterMinZChanged
    Public Event BeforeMaxZChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleChangeEventArgs) Implements IBoundingBox.BeforeMaxZChanged
    Public Event BeforeMinZChanged(ByVal sender As Object, ByVal myEvent As CommonEventArgs.SingleChangeEventArgs) Implements IBoundingBox.BeforeMinZChanged


#End Region

#End Region


    ''' <summary>
    ''' Protected Friend storage for the limits; code in the assembly or a subclass that writes
    ''' these fields directly skips the setters, so no events fire and the min-not-above-max rule is
    ''' not applied.
    ''' </summary>
    Protected Friend msngMinY As Single
    Protected Friend msngMaxX As Single
    Protected Friend msngMaxY As Single
    Protected Friend msngMinX As Single

#End Region

    ''' <summary>
    ''' The Z limits are stored outside the declarations region but follow the same rules as the X
    ''' and Y fields.
    ''' </summary>
    Protected Friend msngMaxZ As Single
    Protected Friend msngMinZ As Single

#Region " InitializeNew "

    ''' <summary>
    ''' Leaves all six limits at the Single default of zero, a box collapsed to a single point at
    ''' the origin.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Arguments are taken in min-then-max order per axis, but the caller need not sort them, since
    ''' reversed pairs are swapped below.
    ''' </summary>
    Public Sub New(ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, _
                   ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)

        msngMinY = MinY
        msngMaxX = MaxX
        msngMaxY = MaxY
        msngMinX = MinX
        msngMaxZ = MaxZ
        msngMinZ = MinZ

        Dim sngTemp As Single

        ' Swapping rather than clamping keeps both given extents: New(5, 0, 0, 1, 3, 3) yields
        ' MinX 1 and MaxX 5. Each axis is checked on its own, and no events are raised during
        ' construction.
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

#End Region

#Region " Custom Properties "

    Public Property MaxX() As Single Implements IBoundingBox.MaxX
        Get

            Return msngMaxX

        End Get
        Set(ByVal Value As Single)

            Dim myEventArgs As CommonEventArgs.SingleChangeEventArgs

            ' An equal value returns without raising either event, so listeners only hear about
            ' real changes.
            If msngMaxX = Value Then Exit Property

            ' Clamp first so the Before event already sees a legal value: with MinX 2 and MaxX 5,
            ' setting MaxX to 1 offers handlers a change from 5 to 2.
            If Value < msngMinX Then
                Value = msngMinX
            End If

            myEventArgs = New CommonEventArgs.SingleChangeEventArgs(msngMaxX, Value)

            Try

                ' Handler exceptions are swallowed; the setter still reads Cancel and NewValue
                ' afterwards, including any changes a handler made before throwing.
                RaiseEvent BeforeMaxXChanged(Me, myEventArgs)

            Catch

            End Try

            ' A cancelling handler leaves MaxX untouched and suppresses AfterMaxXChanged.
            If myEventArgs.Cancel Then

                myEventArgs = Nothing
                Exit Property

            Else

                ' The handler-supplied NewValue is stored, not the original argument, so a Before
                ' handler can redirect the change.
                msngMaxX = myEventArgs.NewValue

            End If

            'Just to testify the new value is greater or equal than
            'its opposite limit...
            If msngMaxX < msngMinX Then msngMaxX = msngMinX
            ' The After event gets a fresh argument carrying only the value actually stored.
            myEventArgs = Nothing

            Try

                RaiseEvent AfterMaxXChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxX))

            Catch
                'Do nothing
            End Try

        End Set
    End Property

    Public Property MaxY() As Single Implements IBoundingBox.MaxY
        Get

            Return msngMaxY

        End Get
        Set(ByVal Value As Single)

            Dim myEventArgs As CommonEventArgs.SingleChangeEventArgs

            ' MaxY follows the same order as MaxX: equality check, clamp to MinY, Before event,
            ' store, re-clamp, After event.
            If msngMaxY = Value Then Exit Property

            If Value < msngMinY Then
                Value = msngMinY
            End If

            myEventArgs = New CommonEventArgs.SingleChangeEventArgs(msngMaxY, Value)

            Try

                RaiseEvent BeforeMaxYChanged(Me, myEventArgs)

            Catch

            End Try

            If myEventArgs.Cancel Then

                myEventArgs = Nothing
                Exit Property

            Else

                msngMaxY = myEventArgs.NewValue

            End If

            'Just to testify the new value is greater or equal than
            'its opposite limit...
            If msngMaxY < msngMinY Then msngMaxY = msngMinY
            myEventArgs = Nothing

            Try

                ' AfterMaxYChanged fires only when the change was not cancelled, and its argument
                ' reflects any handler replacement and re-clamping: with MinY 0, a handler setting
                ' NewValue to -1 results in 0 being reported.
                RaiseEvent AfterMaxYChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxY))

            Catch
                'Do nothing
            End Try

        End Set
    End Property

    Public Property MinX() As Single Implements IBoundingBox.MinX
        Get

            Return msngMinX

        End Get
        Set(ByVal Value As Single)

            Dim myEventArgs As CommonEventArgs.SingleChangeEventArgs

            If msngMinX = Value Then Exit Property

            ' Mirror of the maximum setters: the requested minimum is capped at MaxX, so with MinX
            ' 2 and MaxX 5 a request of 9 becomes 5, leaving the box zero-width on X.
            If Value > msngMaxX Then
                Value = msngMaxX
            End If

            myEventArgs = New CommonEventArgs.SingleChangeEventArgs(msngMinX, Value)

            Try

                RaiseEvent BeforeMinXChanged(Me, myEventArgs)

            Catch

            End Try

            If myEventArgs.Cancel Then

                myEventArgs = Nothing
                Exit Property

            Else

                msngMinX = myEventArgs.NewValue

            End If

            'Just to testify the new value is less or equal than
            'its opposite limit...
            If msngMinX > msngMaxX Then msngMinX = msngMaxX
            myEventArgs = Nothing

            Try

                RaiseEvent AfterMinXChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinX))

            Catch
                'Do nothing
            End Try

        End Set
    End Property

    Public Property MinY() As Single Implements IBoundingBox.MinY
        Get

            Return msngMinY

        End Get
        Set(ByVal Value As Single)

            Dim myEventArgs As CommonEventArgs.SingleChangeEventArgs

            ' MinY follows the same sequence as MinX, capped against MaxY.
            If msngMinY = Value Then Exit Property

            If Value > msngMaxY Then
                Value = msngMaxY
            End If

            myEventArgs = New CommonEventArgs.SingleChangeEventArgs(msngMinY, Value)

            Try

                RaiseEvent BeforeMinYChanged(Me, myEventArgs)

            Catch

            End Try

            ' Cancel exits before any store, so MinY keeps its earlier value and no After event
            ' fires.
            If myEventArgs.Cancel Then

                myEventArgs = Nothing
                Exit Property

            Else

                msngMinY = myEventArgs.NewValue

            End If

            'Just to testify the new value is less or equal than
            'its opposite limit...
            If msngMinY > msngMaxY Then msngMinY = msngMaxY
            myEventArgs = Nothing

            Try

                RaiseEvent AfterMinYChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinY))

            Catch
                'Do nothing
            End Try

        End Set
    End Property

    Public Property MaxZ() As Single Implements IBoundingBox.MaxZ
        Get

            Return msngMaxZ

        End Get
        Set(ByVal Value As Single)

            Dim myEventArgs As CommonEventArgs.SingleChangeEventArgs

            ' The Z setters repeat the X and Y pattern against msngMinZ and msngMaxZ; an unchanged
            ' value raises nothing.
            If msngMaxZ = Value Then Exit Property

            If Value < msngMinZ Then
                Value = msngMinZ
            End If

            myEventArgs = New CommonEventArgs.SingleChangeEventArgs(msngMaxZ, Value)

            Try

                ' Any exception from a BeforeMaxZChanged handler is discarded, and the argument
                ' object is still inspected afterwards.
                RaiseEvent BeforeMaxZChanged(Me, myEventArgs)

            Catch

            End Try

            If myEventArgs.Cancel Then

                myEventArgs = Nothing
                Exit Property

            Else

                msngMaxZ = myEventArgs.NewValue

            End If

            'Just to testify the new value is greater or equal than
            'its opposite limit...
            If msngMaxZ < msngMinZ Then msngMaxZ = msngMinZ
            myEventArgs = Nothing

            Try

                RaiseEvent AfterMaxZChanged(Me, New CommonEventArgs.SingleEventArgs(msngMaxZ))

            Catch
                'Do nothing
            End Try

        End Set
    End Property

    Public Property MinZ() As Single Implements IBoundingBox.MinZ
        Get

            Return msngMinZ

        End Get
        Set(ByVal Value As Single)

            Dim myEventArgs As CommonEventArgs.SingleChangeEventArgs

            If msngMinZ = Value Then Exit Property

            ' Cap at MaxZ before raising BeforeMinZChanged: with MaxZ 3, a request of 4 is offered
            ' to handlers as 3.
            If Value > msngMaxZ Then
                Value = msngMaxZ
            End If

            myEventArgs = New CommonEventArgs.SingleChangeEventArgs(msngMinZ, Value)

            Try

                RaiseEvent BeforeMinZChanged(Me, myEventArgs)

            Catch

            End Try

            If myEventArgs.Cancel Then

                myEventArgs = Nothing
                Exit Property

            Else

                msngMinZ = myEventArgs.NewValue

            End If

            'Just to testify the new value is less or equal than
            'its opposite limit...
            If msngMinZ > msngMaxZ Then msngMinZ = msngMaxZ
            myEventArgs = Nothing

            Try

                ' The After event is raised last, after the re-clamp, so listeners receive the
                ' final clamped MinZ rather than the requested value.
                RaiseEvent AfterMinZChanged(Me, New CommonEventArgs.SingleEventArgs(msngMinZ))

            Catch
                'Do nothing
            End Try

        End Set
    End Property


#End Region

#Region " Custom Methods "

#End Region

End Class
