' Ball3D is a physics object that carries a 3D collision sphere and keeps the sphere's center
' equal to its own position. Each position setter writes the inherited position and then the
' sphere's center. Each X/Y/Z setter writes the sphere first and then goes through the matching
' position setter, so both copies end up with the same value. Change and pre-change events raised
' by the wrapped sphere are re-raised by handler methods, so subscribers can listen on the ball
' instead of on the sphere. The sphere is created only in the parameterless constructor, and every
' other constructor chains into it, so the sphere exists before any member uses it.
Imports System.Xml.Serialization
Imports braroRen
Imports CommonBaseTypes
Imports CommonEventArgs

Namespace Utility
Public Class Ball3D
    Inherits PhisicsObject
    Implements ICollisionSphere3D
    Public Event AfterRadiusChanged As ICollisionSphere.AfterRadiusChangedEventHandler Implements ICollisionSphere.AfterRadiusChanged
    Public Event AfterStyleChanged As ICollision.AfterStyleChangedEventHandler Implements ICollision.AfterStyleChanged
    ''' <summary>
    ''' The center events are Private but implement interface events, so outside code can subscribe
    ''' to them only through an ICollisionSphere3D reference.
    ''' </summary>
    Private Event AfterCollisionSphereCenterXChanged As ICollisionSphere3D.AfterXChangedEventHandler Implements ICollisionSphere3D.AfterXChanged
    Private Event AfterCollisionSphereCenterYChanged As ICollisionSphere3D.AfterYChangedEventHandler Implements ICollisionSphere3D.AfterYChanged
    Private Event AfterCollisionSphereCenterZChanged As ICollisionSphere3D.AfterZChangedEventHandler Implements ICollisionSphere3D.AfterZChanged
    
    Public Event BeforeRadiusChanged As ICollisionSphere.BeforeRadiusChangedEventHandler Implements ICollisionSphere.BeforeRadiusChanged
    Public Event BeforeStyleChanged As ICollision.BeforeStyleChangedEventHandler Implements ICollision.BeforeStyleChanged
    Private Event BeforeCollisionSphereCenterXChanged As ICollisionSphere3D.BeforeXChangedEventHandler Implements ICollisionSphere3D.BeforeXChanged
    Private Event BeforeCollisionSphereCenterYChanged As ICollisionSphere3D.BeforeYChangedEventHandler Implements ICollisionSphere3D.BeforeYChanged
    Private Event BeforeCollisionSphereCenterZChanged As ICollisionSphere3D.BeforeZChangedEventHandler Implements ICollisionSphere3D.BeforeZChanged
    
    ''' <summary>
    ''' WithEvents ties the Handles clauses below to whatever object this field holds. Assigning a
    ''' new sphere moves that wiring to the new object. The new sphere's center must then be set to
    ''' the current Position, or collision and physics coordinates will differ.
    ''' </summary>
    Protected Friend WithEvents mobjSphere As CollisionSphere3D
    ''' <summary>
    ''' Every other constructor reaches this one first, so mobjSphere is never Nothing when a later
    ''' statement uses it.
    ''' </summary>
    Public                  Sub New()
        MyBase.New()
        mobjSphere = New CollisionSphere3D
    End Sub
    ''' <summary>
    ''' The sphere coordinates are written directly, and then the Position setter (the override
    ''' below) writes them again. For (1, 2, 3), the sphere center ends at 1, 2, 3 and so does the
    ''' base position.
    ''' </summary>
    Public                  Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.New()
        mobjSphere.X = X : mobjSphere.Y = Y : mobjSphere.Z = Z
        Me.Position = New Vector(X, Y, Z)
    End Sub
    Public                  Sub New(ByVal Position As Vector)
        Me.New()
        mobjSphere.X = Position.X : mobjSphere.Y = Position.Y : mobjSphere.Z = Position.Z : Me.Position = Position
    End Sub
    ''' <summary>
    ''' Only the style is set here. The center and radius keep whatever defaults CollisionSphere3D
    ''' and the base class give.
    ''' </summary>
    Public                  Sub New(ByVal Style As CollisionStyle)
        Me.New()
        mobjSphere.Style = Style
    End Sub
    ''' <summary>
    ''' The coordinate constructor runs first, and then the style is applied. The same pattern is
    ''' used below for radius and for radius with style.
    ''' </summary>
    Public                  Sub New(ByVal Style As CollisionStyle, ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.New(X, Y, Z)
        mobjSphere.Style = Style
    End Sub
    Public                  Sub New(ByVal Style As CollisionStyle, ByVal Position As Vector)
        Me.New()
        mobjSphere.X = Position.X : mobjSphere.Y = Position.Y : mobjSphere.Z = Position.Z : Me.Position = Position : mobjSphere.Style = Style
    End Sub
    Public                  Sub New(ByVal Radius As Single)
        Me.New()
        mobjSphere.Radius = Radius
    End Sub
    Public                  Sub New(ByVal Radius As Single, ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.New(X, Y, Z)
        mobjSphere.Radius = Radius
    End Sub
    Public                  Sub New(ByVal Radius As Single, ByVal Position As Vector)
        Me.New()
        mobjSphere.X = Position.X : mobjSphere.Y = Position.Y : mobjSphere.Z = Position.Z : Me.Position = Position : mobjSphere.Radius = Radius
    End Sub
    ''' <summary>
    ''' This chains through the Style constructor, so the center stays at its defaults and only the
    ''' style and radius change.
    ''' </summary>
    Public                  Sub New(ByVal Style As CollisionStyle, ByVal Radius As Single)
        Me.New(Style)
        mobjSphere.Radius = Radius
    End Sub
    Public                  Sub New(ByVal Style As CollisionStyle, ByVal Radius As Single, ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.New(X, Y, Z)
        mobjSphere.Radius = Radius : mobjSphere.Style = Style
    End Sub
    Public                  Sub New(ByVal Style As CollisionStyle, ByVal Radius As Single, ByVal Position As Vector)
        Me.New()
        mobjSphere.X = Position.X : mobjSphere.Y = Position.Y : mobjSphere.Z = Position.Z : Me.Position = Position : mobjSphere.Radius = Radius : mobjSphere.Style = Style
    End Sub
    ''' <summary>
    ''' The override keeps the sphere in step whenever the position is set through the base API. The
    ''' base value is written first, then the sphere.
    ''' </summary>
    Public Overrides Property                   XPosition() As Single
        Get
            Return MyBase.XPosition
        End Get
        Set(ByVal Value As Single)
            MyBase.XPosition = Value
            mobjSphere.X = Value
        End Set
    End Property
    Public Overrides Property                   YPosition() As Single
        Get
            Return MyBase.YPosition
        End Get
        Set(ByVal Value As Single)
            MyBase.YPosition = Value
            mobjSphere.Y = Value
        End Set
    End Property
    Public Overrides Property                   ZPosition() As Single
        Get
            Return MyBase.ZPosition
        End Get
        Set(ByVal Value As Single)
            MyBase.ZPosition = Value
            mobjSphere.Z = Value
        End Set
    End Property
    ''' <summary>
    ''' A whole-vector assignment copies each component into the sphere. The sphere only learns
    ''' about position changes that go through one of these setters.
    ''' </summary>
    Public Overrides Property                   Position() As Vector
        Get
            Return MyBase.Position
        End Get
        Set(ByVal Value As Vector)
            MyBase.Position = Value
            mobjSphere.X = Value.X : mobjSphere.Y = Value.Y : mobjSphere.Z = Value.Z
        End Set
    End Property

    ''' <summary>
    ''' Style and Radius live only on the sphere. There is no copy in the base class to keep
    ''' synchronized.
    ''' </summary>
    Public Property                             Style() As CollisionStyle Implements ICollision.Style
        Get
            Return mobjSphere.Style
        End Get
        Set(ByVal Value As CollisionStyle)
            mobjSphere.Style = Value
        End Set
    End Property
    Public Property                             Radius() As Single Implements ICollisionSphere.Radius
        Get
            Return mobjSphere.Radius
        End Get
        Set(ByVal Value As Single)
            mobjSphere.Radius = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting X = 5 writes 5 to the sphere, then calls the XPosition override. That writes 5 to
    ''' the base and writes 5 to the sphere a second time. The Y and Z setters follow the same path.
    ''' </summary>
    Public Property                             X() As Single Implements ICollisionSphere3D.X
        Get
            Return mobjSphere.X
        End Get
        Set(ByVal Value As Single)
            mobjSphere.X = Value : XPosition = Value
        End Set
    End Property
    Public Property                             Y() As Single Implements ICollisionSphere3D.Y
        Get
            Return mobjSphere.Y
        End Get
        Set(ByVal Value As Single)
            mobjSphere.Y = Value : YPosition = Value
        End Set
    End Property
    Public Property                             Z() As Single Implements ICollisionSphere3D.Z
        Get
            Return mobjSphere.Z
        End Get
        Set(ByVal Value As Single)
            mobjSphere.Z = Value : ZPosition = Value
        End Set
    End Property
    ''' <summary>
    ''' Each handler re-raises the sphere's event with the same sender and args. Subscribers
    ''' therefore receive the CollisionSphere3D as sender, not this Ball3D.
    ''' </summary>
    Private Sub                                 mobjSphere_AfterRadiusChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) _
    Handles                                     mobjSphere.AfterRadiusChanged
        RaiseEvent AfterRadiusChanged(sender, e)
    End Sub
    Private Sub                                 mobjSphere_AfterStyleChanged(ByVal sender As Object, ByVal e As braroRen.CollisionStyleEventArgs) _
    Handles                                     mobjSphere.AfterStyleChanged
        RaiseEvent AfterStyleChanged(sender, e)
    End Sub
    ''' <summary>
    ''' This forwards to the private interface event. Only subscribers holding the object as
    ''' ICollisionSphere3D see center-change notifications.
    ''' </summary>
    Private Sub                                 mobjSphere_AfterXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) _
    Handles                                     mobjSphere.AfterXChanged
        RaiseEvent AfterCollisionSphereCenterXChanged(sender, e)
    End Sub
    Private Sub                                 mobjSphere_AfterYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) _
    Handles                                     mobjSphere.AfterYChanged
        RaiseEvent AfterCollisionSphereCenterYChanged(sender, e)
    End Sub
    Private Sub                                 mobjSphere_AfterZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) _
    Handles                                     mobjSphere.AfterZChanged
        RaiseEvent AfterCollisionSphereCenterZChanged(sender, e)
    End Sub
    
    ''' <summary>
    ''' The Before events pass along the same args object they received. Anything a subscriber does
    ''' with e is done on the instance the sphere raised.
    ''' </summary>
    Private Sub                                 mobjSphere_BeforeRadiusChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) _
    Handles                                     mobjSphere.BeforeRadiusChanged
        RaiseEvent BeforeRadiusChanged(sender, e)
    End Sub
    Private Sub                                 mobjSphere_BeforeStyleChanged(ByVal sender As Object, ByVal e As braroRen.CollisionStyleChangedEventArgs) _
    Handles                                     mobjSphere.BeforeStyleChanged
        RaiseEvent BeforeStyleChanged(sender, e)
    End Sub
    Private Sub                                 mobjSphere_BeforeXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) _
    Handles                                     mobjSphere.BeforeXChanged
        RaiseEvent BeforeCollisionSphereCenterXChanged(sender, e)
    End Sub
    Private Sub                                 mobjSphere_BeforeYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) _
    Handles                                     mobjSphere.BeforeYChanged
        RaiseEvent BeforeCollisionSphereCenterYChanged(sender, e)
    End Sub
    ''' <summary>
    ''' This is the last forwarder. Each of the sphere's ten events has exactly one handler here,
    ''' mapping it to the same-named event of the ball.
    ''' </summary>
    Private Sub                                 mobjSphere_BeforeZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) _
    Handles                                     mobjSphere.BeforeZChanged
        RaiseEvent BeforeCollisionSphereCenterZChanged(sender, e)
    End Sub
End Class
End Namespace
