' Gives a physics object an axis-aligned 3D collision box that travels with it. The bounds and the
' style live in a wrapped CollisionBox3D, and Box3D's bound and style properties read and write
' that box directly. The overridden position setters shift every bound by the same offset the
' position moves. Each change event the wrapped box raises is caught by a handler here and raised
' again as the matching ICollisionBox3D or ICollision event, with the inner sender and arguments
' passed on unchanged.
Option Strict On
Option Explicit On
Imports CommonBaseTypes
Imports braroRen

Namespace Utility

    ''' <summary>
    ''' Position and bounds are separate state. The position setters carry the bounds along, but
    ''' writing a bound does not move the position, so the box need not stay centred on the position
    ''' or even contain it.
    ''' </summary>
    Public Class Box3D
        Inherits PhisicsObject
        Implements ICollisionBox3D
#Region "Collision Box Variables"
        ''' <summary>
        ''' Declared WithEvents, so each reassignment in a constructor rewires the Handles clauses
        ''' below to the new box, and the relayed events always follow the current instance. The box
        ''' created by this initializer stays in use only in the parameterless and style-only
        ''' constructors.
        ''' </summary>
        Protected Friend WithEvents mobjBox As New CollisionBox3D
        ''' <summary>
        ''' These bound events are private, so callers can attach to them only through an
        ''' ICollisionBox3D reference. The relay handlers further down are the only code here that
        ''' raises them.
        ''' </summary>
        Private Event AfterCollisionBoxMaxXChanged(sender As Object, e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMaxXChanged
        Private Event AfterCollisionBoxMaxYChanged(sender As Object, e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMaxYChanged
        Private Event AfterCollisionBoxMaxZChanged(sender As Object, e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMaxZChanged
        Private Event AfterCollisionBoxMinXChanged(sender As Object, e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMinXChanged
        Private Event AfterCollisionBoxMinYChanged(sender As Object, e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMinYChanged
        Private Event AfterCollisionBoxMinZChanged(sender As Object, e As CommonEventArgs.SingleEventArgs) Implements ICollisionBox3D.AfterMinZChanged
        ''' <summary>
        ''' Before events take change arguments rather than the plain single-value arguments used by
        ''' the After events; both kinds are forwarded untouched.
        ''' </summary>
        Private Event BeforeCollisionBoxMaxXChanged(sender As Object, e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMaxXChanged
        Private Event BeforeCollisionBoxMaxYChanged(sender As Object, e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMaxYChanged
        Private Event BeforeCollisionBoxMaxZChanged(sender As Object, e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMaxZChanged
        Private Event BeforeCollisionBoxMinXChanged(sender As Object, e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMinXChanged
        Private Event BeforeCollisionBoxMinYChanged(sender As Object, e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMinYChanged
        Private Event BeforeCollisionBoxMinZChanged(sender As Object, e As CommonEventArgs.SingleChangeEventArgs) Implements ICollisionBox3D.BeforeMinZChanged
        ''' <summary>
        ''' Unlike the bound events, the style events are public, so they can be handled on a Box3D
        ''' reference as well as through ICollision.
        ''' </summary>
        Public Event AfterStyleChanged(sender As Object, e As CollisionStyleEventArgs) Implements ICollision.AfterStyleChanged
        Public Event BeforeStyleChanged(sender As Object, e As CollisionStyleChangedEventArgs) Implements ICollision.BeforeStyleChanged
#End Region
#Region "New"
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' The bounds are stored as given, a reversed pair swapped, and the object's own position
        ''' is not changed to match the box.
        ''' </summary>
        Public Sub New(ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
            ' The chained call builds the base object and runs the field initializer; the box it
            ' creates is then replaced on the next line.
            Me.New()
            mobjBox = New CollisionBox3D(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        End Sub
        Public Sub New(ByVal Min As VectorObject, ByVal Max As VectorObject)
            Me.New()
            ' Both arguments are checked before either is read, so a null gives an
            ' ArgumentNullException naming the parameter instead of a NullReferenceException from
            ' reading Min.X.
            If Min Is Nothing Then Throw New ArgumentNullException("Min")
            If Max Is Nothing Then Throw New ArgumentNullException("Max")
            mobjBox = New CollisionBox3D(Min.X, Min.Y, Min.Z, Max.X, Max.Y, Max.Z)
        End Sub
        Public Sub New(ByVal Style As CollisionStyle)
            Me.New()
            ' Keeps the initializer's default bounds and changes only the style.
            mobjBox.Style = Style
        End Sub
        Public Sub New(ByVal Style As CollisionStyle, ByVal MinX As Single, ByVal MinY As Single, ByVal MinZ As Single, ByVal MaxX As Single, ByVal MaxY As Single, ByVal MaxZ As Single)
            ' The style must be applied after the chained call, because that call replaces mobjBox
            ' and any style set on the earlier box would be lost.
            Me.New(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
            mobjBox.Style = Style
        End Sub
        Public Sub New(ByVal Style As CollisionStyle, ByVal Min As VectorObject, ByVal Max As VectorObject)
            Me.New()
            If Min Is Nothing Then Throw New ArgumentNullException("Min")
            If Max Is Nothing Then Throw New ArgumentNullException("Max")
            ' The same null checks and replacement as the vector constructor; the style is set
            ' only once the new box exists.
            mobjBox = New CollisionBox3D(Min.X, Min.Y, Min.Z, Max.X, Max.Y, Max.Z)
            mobjBox.Style = Style
        End Sub
#End Region
#Region "Properties"
        Public Overrides Property XPosition As Single
            Get
                Return MyBase.XPosition
            End Get
            Set(value As Single)
                ' Both X bounds move by the distance the position travels, and this runs before
                ' the base setter so the delta uses the old position. Example: with position X at
                ' 2, MinX 1 and MaxX 3, setting 5 gives a delta of 3, so MaxX becomes 6 and MinX
                ' 4, keeping the width at 2.
                mobjBox.MaxX += value - MyBase.Position.X
                mobjBox.MinX += value - MyBase.Position.X
                MyBase.XPosition = value
            End Set
        End Property
        Public Overrides Property YPosition As Single
            Get
                Return MyBase.YPosition
            End Get
            Set(value As Single)
                ' Same shift on Y: the delta is read before the base setter changes Position.Y.
                mobjBox.MaxY += value - MyBase.Position.Y
                mobjBox.MinY += value - MyBase.Position.Y
                MyBase.YPosition = value
            End Set
        End Property
        Public Overrides Property ZPosition As Single
            Get
                Return MyBase.ZPosition
            End Get
            Set(value As Single)
                ' Same shift on Z, ordered the same way.
                mobjBox.MaxZ += value - MyBase.Position.Z
                mobjBox.MinZ += value - MyBase.Position.Z
                MyBase.ZPosition = value
            End Set
        End Property
        Public Overrides Property Position As CommonBaseTypes.Vector
            Get
                Return MyBase.Position
            End Get
            Set(value As CommonBaseTypes.Vector)
                ' All six bounds move by the per-axis difference between the new vector and the
                ' current position. Every difference is read before MyBase.Position is replaced at
                ' the end; moving that assignment earlier would make each delta zero and leave the
                ' box behind. Example: moving from (0,0,0) to (1,-2,3) adds 1 to both X bounds, -2
                ' to both Y bounds and 3 to both Z bounds.
                mobjBox.MaxX += value.X - MyBase.Position.X
                mobjBox.MaxY += value.Y - MyBase.Position.Y
                mobjBox.MaxZ += value.Z - MyBase.Position.Z
                mobjBox.MinX += value.X - MyBase.Position.X
                mobjBox.MinY += value.Y - MyBase.Position.Y
                mobjBox.MinZ += value.Z - MyBase.Position.Z
                MyBase.Position = value
            End Set
        End Property
        Public Property Style As braroRen.CollisionStyle Implements braroRen.ICollision.Style
            Get
                ' Style is held only by the wrapped box, and Box3D keeps no copy of its own.
                Return mobjBox.Style
            End Get
            Set(value As braroRen.CollisionStyle)
                mobjBox.Style = value
            End Set
        End Property
        Public Property MaxX As Single Implements braroRen.ICollisionBox3D.MaxX
            Get
                Return mobjBox.MaxX
            End Get
            Set(value As Single)
                ' Writing a bound directly changes only the box; the object's position stays where
                ' it was.
                mobjBox.MaxX = value
            End Set
        End Property
        Public Property MaxY As Single Implements braroRen.ICollisionBox3D.MaxY
            Get
                Return mobjBox.MaxY
            End Get
            Set(value As Single)
                mobjBox.MaxY = value
            End Set
        End Property
        Public Property MaxZ As Single Implements braroRen.ICollisionBox3D.MaxZ
            Get
                Return mobjBox.MaxZ
            End Get
            Set(value As Single)
                mobjBox.MaxZ = value
            End Set
        End Property
        Public Property MinX As Single Implements braroRen.ICollisionBox3D.MinX
            Get
                Return mobjBox.MinX
            End Get
            Set(value As Single)
                mobjBox.MinX = value
            End Set
        End Property
        Public Property MinY As Single Implements braroRen.ICollisionBox3D.MinY
            Get
                Return mobjBox.MinY
            End Get
            Set(value As Single)
                mobjBox.MinY = value
            End Set
        End Property
        Public Property MinZ As Single Implements braroRen.ICollisionBox3D.MinZ
            Get
                Return mobjBox.MinZ
            End Get
            Set(value As Single)
                mobjBox.MinZ = value
            End Set
        End Property
#End Region
#Region "Collision Box Event Handler"
        Private Sub mobjBox_AfterMaxXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Handles mobjBox.AfterMaxXChanged
            ' The relays forward the sender the wrapped box supplied rather than substituting Me,
            ' so handlers see whatever sender CollisionBox3D passes.
            RaiseEvent AfterCollisionBoxMaxXChanged(sender, e)
        End Sub
        Private Sub mobjBox_AfterMaxYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Handles mobjBox.AfterMaxYChanged
            RaiseEvent AfterCollisionBoxMaxYChanged(sender, e)
        End Sub
        Private Sub mobjBox_AfterMaxZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Handles mobjBox.AfterMaxZChanged
            RaiseEvent AfterCollisionBoxMaxZChanged(sender, e)
        End Sub
        Private Sub mobjBox_AfterMinXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Handles mobjBox.AfterMinXChanged
            RaiseEvent AfterCollisionBoxMinXChanged(sender, e)
        End Sub
        Private Sub mobjBox_AfterMinYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Handles mobjBox.AfterMinYChanged
            RaiseEvent AfterCollisionBoxMinYChanged(sender, e)
        End Sub
        Private Sub mobjBox_AfterMinZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleEventArgs) Handles mobjBox.AfterMinZChanged
            RaiseEvent AfterCollisionBoxMinZChanged(sender, e)
        End Sub
        ''' <summary>
        ''' This raises the public AfterStyleChanged with the wrapped box's arguments exactly as
        ''' they arrive.
        ''' </summary>
        Private Sub mobjBox_AfterStyleChanged(ByVal sender As Object, ByVal e As CollisionStyleEventArgs) Handles mobjBox.AfterStyleChanged
            RaiseEvent AfterStyleChanged(sender, e)
        End Sub
        ''' <summary>
        ''' In the Before relays, the subscriber receives the same argument object the wrapped box
        ''' raised, not a copy.
        ''' </summary>
        Private Sub mobjBox_BeforeMaxXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Handles mobjBox.BeforeMaxXChanged
            RaiseEvent BeforeCollisionBoxMaxXChanged(sender, e)
        End Sub
        Private Sub mobjBox_BeforeMaxYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Handles mobjBox.BeforeMaxYChanged
            RaiseEvent BeforeCollisionBoxMaxYChanged(sender, e)
        End Sub
        Private Sub mobjBox_BeforeMaxZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Handles mobjBox.BeforeMaxZChanged
            RaiseEvent BeforeCollisionBoxMaxZChanged(sender, e)
        End Sub
        Private Sub mobjBox_BeforeMinXChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Handles mobjBox.BeforeMinXChanged
            RaiseEvent BeforeCollisionBoxMinXChanged(sender, e)
        End Sub
        Private Sub mobjBox_BeforeMinYChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Handles mobjBox.BeforeMinYChanged
            RaiseEvent BeforeCollisionBoxMinYChanged(sender, e)
        End Sub
        Private Sub mobjBox_BeforeMinZChanged(ByVal sender As Object, ByVal e As CommonEventArgs.SingleChangeEventArgs) Handles mobjBox.BeforeMinZChanged
            RaiseEvent BeforeCollisionBoxMinZChanged(sender, e)
        End Sub
        ''' <summary>
        ''' Style before-change is relayed the same way, completing the twelve bound relays and two
        ''' style relays.
        ''' </summary>
        Private Sub mobjBox_BeforeStyleChanged(ByVal sender As Object, ByVal e As CollisionStyleChangedEventArgs) Handles mobjBox.BeforeStyleChanged
            RaiseEvent BeforeStyleChanged(sender, e)
        End Sub
#End Region
    End Class
End Namespace
