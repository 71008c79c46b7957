''' <summary>
''' Holds a radius and a CollisionStyle, and routes every change to them through a cancellable
''' before-event and then an after-event. Constructors write the fields directly and raise no
''' events; they also clamp a negative radius to zero. The Radius and Style setters share one
''' pattern. Each builds change args from the stored and requested value, lets BeforeXxx handlers
''' cancel or adjust the change, and stores the args' NewValue. It then announces the stored value
''' through AfterXxx.
''' </summary>
Public Class CollisionSphere
    Implements ICollisionSphere

    Protected Friend msngRadius As Single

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

#End Region

#Region "Public Properties"

    Public Event AfterRadiusChanged As ICollisionSphere.AfterRadiusChangedEventHandler Implements braroRen.ICollisionSphere.AfterRadiusChanged

    Public Event BeforeRadiusChanged As ICollisionSphere.BeforeRadiusChangedEventHandler Implements braroRen.ICollisionSphere.BeforeRadiusChanged

    Property Radius() As Single Implements braroRen.ICollisionSphere.Radius
        Get
            Return msngRadius
        End Get
        Set(ByVal Value As Single)
            ' The clamp runs before the args are built, so Before handlers see 0 as the requested
            ' value. For example, setting -3 on a radius of 5 offers them a change from 5 to 0.
            If Value < 0 Then Value = 0
            Dim a As New CommonEventArgs.SingleChangeEventArgs(msngRadius, Value)
            ' Handler exceptions are swallowed, so a failing Before handler does not block the
            ' change. Only a.Cancel being set decides whether the change is dropped.
            Try
                RaiseEvent BeforeRadiusChanged(Me, a)
            Catch
            End Try
            If a.Cancel Then
                a = Nothing
            Else
                ' Stores the args' NewValue rather than Value, so whatever the handlers left there
                ' is what gets kept.
                msngRadius = a.NewValue
                a = Nothing
                Try
                    RaiseEvent AfterRadiusChanged(Me, New CommonEventArgs.SingleEventArgs(msngRadius))
                Catch
                End Try
            End If
        End Set
    End Property

    Public Event AfterStyleChanged As ICollision.AfterStyleChangedEventHandler Implements braroRen.ICollisionSphere.AfterStyleChanged

    Public Event BeforeStyleChanged As ICollision.BeforeStyleChangedEventHandler Implements braroRen.ICollisionSphere.BeforeStyleChanged

    Public Property Style() As braroRen.CollisionStyle Implements braroRen.ICollisionSphere.Style
        Get
            Return mintStyle
        End Get
        Set(ByVal Value As braroRen.CollisionStyle)
            ' Same cancel-then-commit pattern as Radius, but any style value is accepted without
            ' checks.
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
