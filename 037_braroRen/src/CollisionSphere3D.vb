''' <summary>
''' Holds a sphere's radius, a position on three axes and a CollisionStyle, following the same
''' change protocol as CollisionSphere and extending it to X, Y and Z. Each setter builds change
''' args from the stored and requested value and raises a cancellable Before event. Unless the
''' change is cancelled, it stores the args' NewValue and raises the After event with the stored
''' value. Constructors chain through each other and write the fields directly, so they raise no
''' events. SetPosition updates all three axes, either through those setters or straight to the
''' fields.
''' </summary>
Public Class CollisionSphere3D
    Implements ICollisionSphere3D

    Protected Friend msngRadius As Single
    Protected Friend msngXPosition As Single
    Protected Friend msngYPosition As Single
    Protected Friend msngZPosition As Single

    'Initialize to KeepOutside, since that is the default style for CollisionSolids, and as this will usually be combined with someone with a CollisionSolid in that scenario
    Protected Friend mintStyle As CollisionStyle = CollisionStyle.KeepOutside

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal Radius As Single)
        Me.New()
        If Radius < 0 Then Radius = 0
        msngRadius = Radius
    End Sub

    Public Sub New(ByVal Style As CollisionStyle)
        Me.New()
        mintStyle = Style
    End Sub

    Public Sub New(ByVal Style As CollisionStyle, ByVal Radius As Single)
        Me.New(Radius)
        mintStyle = Style
    End Sub

    ''' <summary>
    ''' Position-only constructor; radius stays 0 and style stays KeepOutside from the field
    ''' initializer.
    ''' </summary>
    Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.New()
        msngXPosition = X
        msngYPosition = Y
        msngZPosition = Z
    End Sub

    ''' <summary>
    ''' Sets the position first, then clamps the radius; for example, New(-2, 1, 2, 3) gives radius
    ''' 0 at (1, 2, 3).
    ''' </summary>
    Public Sub New(ByVal Radius As Single, ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.New(X, Y, Z)
        If Radius < 0 Then Radius = 0
        msngRadius = Radius
    End Sub

    Public Sub New(ByVal Style As CollisionStyle, ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.New(X, Y, Z)
        mintStyle = Style
    End Sub

    ''' <summary>
    ''' Chains through the radius-and-position constructor, then replaces the initializer's
    ''' KeepOutside with Style.
    ''' </summary>
    Public Sub New(ByVal Style As CollisionStyle, ByVal Radius As Single, ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.New(Radius, X, Y, Z)
        mintStyle = Style
    End Sub

#End Region

#Region "Public Properties"

    Public Event AfterRadiusChanged As ICollisionSphere.AfterRadiusChangedEventHandler Implements braroRen.ICollisionSphere.AfterRadiusChanged

    Public Event BeforeRadiusChanged As ICollisionSphere.BeforeRadiusChangedEventHandler Implements braroRen.ICollisionSphere.BeforeRadiusChanged

    Property Radius() As Single Implements braroRen.ICollisionSphere.Radius
        Get
            Return msngRadius
        End Get
        Set(ByVal Value As Single)
            ' No clamp is applied here: a Value of -2 is offered to the Before handlers and stored
            ' as -2 unless they cancel or change NewValue.
            Dim a As New CommonEventArgs.SingleChangeEventArgs(msngRadius, Value)
            ' Exceptions from handlers are swallowed; a failing handler does not stop the update,
            ' only a.Cancel does.
            Try
                RaiseEvent BeforeRadiusChanged(Me, a)
            Catch
            End Try
            If a.Cancel Then
                a = Nothing
            Else
                ' Stores NewValue from the args, not Value, so a handler's adjustment wins.
                msngRadius = a.NewValue
                a = Nothing
                Try
                    RaiseEvent AfterRadiusChanged(Me, New CommonEventArgs.SingleEventArgs(msngRadius))
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' With RaiseEvents True, each axis goes through its own setter in X, Y, Z order. Handlers can
    ''' therefore cancel one axis while the others still move, leaving a mixed position. With
    ''' RaiseEvents False, the three fields are written directly and no events fire.
    ''' </summary>
    Public Sub SetPosition(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, Optional ByVal RaiseEvents As Boolean = True)
        If RaiseEvents Then
            Me.X = X
        Else
            msngXPosition = X
        End If
        If RaiseEvents Then
            Me.Y = Y
        Else
            msngYPosition = Y
        End If
        If RaiseEvents Then
            Me.Z = Z
        Else
            msngZPosition = Z
        End If
    End Sub

    Public Event AfterXChanged As ICollisionSphere3D.AfterXChangedEventHandler Implements braroRen.ICollisionSphere3D.AfterXChanged

    Public Event AfterYChanged As ICollisionSphere3D.AfterYChangedEventHandler Implements braroRen.ICollisionSphere3D.AfterYChanged

    Public Event BeforeXChanged As ICollisionSphere3D.BeforeXChangedEventHandler Implements braroRen.ICollisionSphere3D.BeforeXChanged

    Public Event BeforeYChanged As ICollisionSphere3D.BeforeYChangedEventHandler Implements braroRen.ICollisionSphere3D.BeforeYChanged

    Property X() As Single Implements braroRen.ICollisionSphere3D.X
        Get
            Return msngXPosition
        End Get
        Set(ByVal Value As Single)
            ' Same protocol as Radius; X, Y and Z each have their own Before and After events, so
            ' listeners can watch a single axis.
            Dim a As New CommonEventArgs.SingleChangeEventArgs(msngXPosition, Value)
            Try
                RaiseEvent BeforeXChanged(Me, a)
            Catch
            End Try
            If a.Cancel Then
                a = Nothing
            Else
                msngXPosition = a.NewValue
                a = Nothing
                Try
                    ' The After event carries the stored value, which differs from the requested
                    ' one if a Before handler changed NewValue.
                    RaiseEvent AfterXChanged(Me, New CommonEventArgs.SingleEventArgs(msngXPosition))
                Catch
                End Try
            End If
        End Set
    End Property

    Property Y() As Single Implements braroRen.ICollisionSphere3D.Y
        Get
            Return msngYPosition
        End Get
        Set(ByVal Value As Single)
            Dim a As New CommonEventArgs.SingleChangeEventArgs(msngYPosition, Value)
            Try
                RaiseEvent BeforeYChanged(Me, a)
            Catch
            End Try
            If a.Cancel Then
                a = Nothing
            Else
                msngYPosition = a.NewValue
                a = Nothing
                Try
                    RaiseEvent AfterYChanged(Me, New CommonEventArgs.SingleEventArgs(msngYPosition))
                Catch
                End Try
            End If
        End Set
    End Property

    Public Event AfterZChanged As ICollisionSphere3D.AfterZChangedEventHandler Implements braroRen.ICollisionSphere3D.AfterZChanged

    Public Event BeforeZChanged As ICollisionSphere3D.BeforeZChangedEventHandler Implements braroRen.ICollisionSphere3D.BeforeZChanged

    Property Z() As Single Implements braroRen.ICollisionSphere3D.Z
        Get
            Return msngZPosition
        End Get
        Set(ByVal Value As Single)
            Dim a As New CommonEventArgs.SingleChangeEventArgs(msngZPosition, Value)
            Try
                RaiseEvent BeforeZChanged(Me, a)
            Catch
            End Try
            If a.Cancel Then
                a = Nothing
            Else
                msngZPosition = a.NewValue
                a = Nothing
                Try
                    RaiseEvent AfterZChanged(Me, New CommonEventArgs.SingleEventArgs(msngZPosition))
                Catch
                End Try
            End If
        End Set
    End Property

    Public Event AfterStyleChanged As ICollision.AfterStyleChangedEventHandler Implements braroRen.ICollisionSphere3D.AfterStyleChanged

    Public Event BeforeStyleChanged As ICollision.BeforeStyleChangedEventHandler Implements braroRen.ICollisionSphere3D.BeforeStyleChanged

    Public Property Style() As braroRen.CollisionStyle Implements braroRen.ICollisionSphere3D.Style
        Get
            Return mintStyle
        End Get
        Set(ByVal Value As braroRen.CollisionStyle)
            ' Style accepts any CollisionStyle value; only a Before handler can veto or swap it.
            Dim a As New CollisionStyleChangedEventArgs(mintStyle, Value)
            Try
                RaiseEvent BeforeStyleChanged(Me, a)
            Catch
            End Try
            If a.Cancel Then
                a = Nothing
            Else
                mintStyle = a.NewValue
                a = Nothing
                Try
                    RaiseEvent AfterStyleChanged(Me, New CollisionStyleEventArgs(mintStyle))
                Catch
                End Try
            End If
        End Set
    End Property

#End Region

End Class
