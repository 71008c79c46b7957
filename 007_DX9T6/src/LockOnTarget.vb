Imports System.Collections.ObjectModel
Imports Microsoft.DirectX

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : LockOnTargetPosition
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Represents a position.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class LockOnTargetPosition
    Implements ILockOnTarget

    ' Variables
    Protected Friend mobjPosition As Vector3

    ''' <summary>
    ''' Overridable so derived targets can compute the exposed point instead of returning the stored
    ''' one.
    ''' </summary>
    Public Overridable Property TargetPosition() As Microsoft.DirectX.Vector3 Implements ILockOnTarget.TargetPosition
        Get
            Return mobjPosition
        End Get
        Set(ByVal value As Microsoft.DirectX.Vector3)
            mobjPosition = value
        End Set
    End Property

End Class

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : LockOnTargetRelative
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Represents a position relative to a master object.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class LockOnTargetRelative
    Inherits LockOnTargetPosition

    ' Variables
    Protected Friend mobjRelative As Vector3

    Public Overridable Property Relative() As Microsoft.DirectX.Vector3
        Get
            Return mobjRelative
        End Get
        Set(ByVal value As Microsoft.DirectX.Vector3)
            mobjRelative = value
        End Set
    End Property

    Public Overrides Property TargetPosition() As Microsoft.DirectX.Vector3
        Get
            ' The exposed point is the stored position minus the offset. With position (10,0,0)
            ' and Relative (2,0,0), this returns (8,0,0).
            Return Vector3.Subtract(mobjPosition, mobjRelative)
        End Get
        Set(ByVal value As Microsoft.DirectX.Vector3)
            ' Writing TargetPosition sets the offset, which is the same field as Relative, and
            ' leaves the base position alone. Writing (3,0,0) with position (10,0,0) then reads
            ' back (7,0,0).
            mobjRelative = value
        End Set
    End Property

End Class

''' -----------------------------------------------------------------------------
''' Project	 : DX9T6
''' Class	 : LockOnTarget
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Represents a LOT connection between objects
''' </summary>
''' -----------------------------------------------------------------------------
Public NotInheritable Class LockOnTarget(Of [Object] As New)

    ' Variables
    Friend Shared mobjLockOnTargets As New Collection(Of ILockOnTarget)

    ''' -----------------------------------------------------------------------------
    ''' Project	 : DX9T6
    ''' Class	 : LOT
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Represents a LOT connection between objects
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class LOT

        ' Variables
        Public Parent As String
        Public Child As String

    End Class

    ''' <summary>
    ''' Holds the type of the lock-on target
    ''' </summary>
    Public Enum LockOnType As Integer
        ' Holds a camera
        Camera
        ' Holds a CameraTarget
        CameraTarget
        ' Points to a particular Mesh
        Mesh
        ' Points to a particular position, often used in conjunction with a Collision callback System, for items that have no specific model (position is as good as target), i.e. Explosions.
        Point
    End Enum

End Class
