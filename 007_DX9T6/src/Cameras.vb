Imports System.Drawing
Imports System.Collections.ObjectModel
Imports System.Math
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' ----------------------------------------------------------------------------
''' Class	 : Cameras
''' 
''' ----------------------------------------------------------------------------
''' <summary>
''' This module contains all functions to access the internal Cameras 
''' storage.
''' </summary>
''' ----------------------------------------------------------------------------
Public Module Cameras

#Region " Cameras storage"

    ' Holds the stored camera positions
    Friend mobjCameras As New Collection(Of Camera)
    ' Holds a reference to the active camera
    Friend mintCurrentCamera As Integer = (-1)

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveAllCameras
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes all cameras from the internal storage.
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Sub RemoveAllCameras()
        ' mintCurrentCamera is left as is. Until cameras are added again, the index checks make
        ' current-camera calls return Nothing or do nothing.
        mobjCameras.Clear()
    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetNumberOfCameras
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the number of Cameras in the storage
    ''' </summary>
    ''' <returns>Total number of objects</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetNumberOfCameras() As Integer
        Return mobjCameras.Count
    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetCurrentCameraIndex
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the index of the current active camera. Use methods to manipulate the
    ''' current camera instead of referencing into a camera index.
    ''' </summary>
    ''' <returns>Index to the current active camera, -1 if undefined.</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetCurrentCameraIndex() As Integer
        ' Return the index to the current active camera
        Return mintCurrentCamera

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: SetCurrentCameraIndex
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the current camera index. Use methods to manipulate the current camera
    ''' instead of referencing into a camera index.
    ''' </summary>
    ''' <param name="Value">Reference to the index of the camera that shall be used.</param>
    ''' <returns>True if successful, False in case of an error.</returns>
    ''' ----------------------------------------------------------------------------
    Public Function SetCurrentCameraIndex(ByVal Value As Integer, _
                                          Optional ByVal ApplyCamera As Boolean = False) As Boolean

        ' Set the current camera index
        If Value < 0 Then Return False
        ' The valid range is 0 to Count - 1, so on an empty store every value fails.
        If Value > (mobjCameras.Count - 1) Then Return False

        ' Change current camera
        mintCurrentCamera = Value
        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: RemoveCamera
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Removes the camera with the specified index from the internal storage. Any
    ''' indexes above this will change during this process.
    ''' </summary>
    ''' <param name="Index">Reference to the Camera object</param>
    ''' <returns>True if successfull, False in case of an error</returns>
    ''' ----------------------------------------------------------------------------
    Public Function RemoveCamera(ByVal Index As Integer) As Boolean

        ' Check if index is OK
        If Index < 0 Then Return False
        If Index > (mobjCameras.Count - 1) Then Return False

        ' Check if current camera
        If Index = mintCurrentCamera Then
            ' Set current camera to undefined.
            mintCurrentCamera = (-1)
        End If

        ' Remove camera, indexes will change
        mobjCameras.RemoveAt(Index)
        If Index < mintCurrentCamera Then mintCurrentCamera -= 1

        ' Cameras above Index have shifted down by one. mintCurrentCamera is reset when it
        ' equalled Index, and follows the shift when it was above Index.
        Return True

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: AddCamera
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Add a new camera to the internal storage. You may specify if the just added
    ''' camera shall be the default camera.
    ''' </summary>
    ''' <param name="Position">Original position of the camera</param>
    ''' <param name="LookAt">Where the camera is looking at.</param>
    ''' <param name="Orientation">The vector indicating the up vector of the camera.</param>
    ''' <param name="FOV">The angle available to the view of the camera, in radians.</param>
    ''' <param name="NearPlane">Minimum distance-of-ability the camera can see.</param>
    ''' <param name="FarPlane">Maximum distance-of-ability the camera can see.</param>
    ''' <param name="SetAsCurrent">Sets the added camera to be the current one - Optional, defaults to false.</param>
    ''' <returns>Index of the added camera object</returns>
    ''' ----------------------------------------------------------------------------
    Public Function AddCamera(ByVal Position As Microsoft.DirectX.Vector3, _
                              ByVal LookAt As Microsoft.DirectX.Vector3, _
                              ByVal Orientation As Microsoft.DirectX.Vector3, _
                              ByVal FOV As Single, _
                              ByVal NearPlane As Single, _
                              ByVal FarPlane As Single, _
                              Optional ByVal SetAsCurrent As Boolean = False) As Integer

        ' Create new Camera object, and add it to camera storage
        Dim objCamera As New Camera
        ' The position is written through the camera's lock-on position object, not a plain field.
        objCamera.TargetPosition.TargetPosition = Position
        objCamera.LookAt = LookAt
        objCamera.Orientation = Orientation
        ' FOV is stored as given, in radians. FOV, near plane and far plane are not range-checked.
        objCamera.FieldOfView = FOV
        objCamera.NearPlane = NearPlane
        objCamera.FarPlane = FarPlane
        ' A freshly created object occurs once in the store, so IndexOf below returns Count - 1.
        mobjCameras.Add(objCamera)

        ' See if we need to set the new camera as default/current
        If SetAsCurrent = True Then
            ' Set the new camera as the active/current/default camera
            mintCurrentCamera = mobjCameras.IndexOf(objCamera)
        End If

        ' Return index to the added camera
        Return mobjCameras.IndexOf(objCamera)

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetCamera
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Receives a reference to the current Camera object.
    ''' </summary>
    ''' <returns>The desired Camera object, nothing if failed.</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetCamera() As Camera

        ' Uses the current index, so this returns Nothing while it is -1 or out of range.
        Return GetCamera(mintCurrentCamera)

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: GetCamera
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Receives a reference to the Camera object in the specified index.
    ''' </summary>
    ''' <param name="Index">Index of the reference to the object</param>
    ''' <returns>The desired Camera object, nothing if failed.</returns>
    ''' ----------------------------------------------------------------------------
    Public Function GetCamera(ByVal Index As Integer) As Camera

        ' Check if index is OK
        If Index < 0 Then Return Nothing
        If Index > (mobjCameras.Count - 1) Then Return Nothing

        ' Return
        Return mobjCameras.Item(Index)

    End Function

    ''' ----------------------------------------------------------------------------
    ''' Function	: RotateCamera
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Rotates the current camera over the specified axis.
    ''' </summary>
    ''' <param name="Yaw">Rotation over the x axis</param>
    ''' <param name="Pitch">Rotation over the y axis</param>
    ''' <param name="Roll">Rotation over the z axis</param>
    ''' ----------------------------------------------------------------------------
    Public Sub RotateCamera(ByVal Yaw As Single, ByVal Pitch As Single, ByVal Roll As Single)

        ' Does nothing while no camera is current.
        RotateCamera(mintCurrentCamera, Yaw, Pitch, Roll)

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: RotateCamera
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Rotates the camera with the specified index over the specified axis.
    ''' </summary>
    ''' <param name="Index">The index into the camera storage</param>
    ''' <param name="Yaw">Rotation over the x axis</param>
    ''' <param name="Pitch">Rotation over the y axis</param>
    ''' <param name="Roll">Rotation over the z axis</param>
    ''' ----------------------------------------------------------------------------
    Public Sub RotateCamera(ByVal Index As Integer, ByVal Yaw As Single, ByVal Pitch As Single, ByVal Roll As Single)

        ' Check if index is OK
        If Index < 0 Then Exit Sub
        If Index > (mobjCameras.Count - 1) Then Exit Sub

        ' Rotate around axis
        Dim objNewPosition As Vector3
        Dim objAxis As Vector3
        With mobjCameras.Item(Index)
            Dim objPosition As Microsoft.DirectX.Vector3 = .TargetPosition.TargetPosition
            Dim objTarget As Microsoft.DirectX.Vector3 = .LookAt
            ' Yaw, pitch and roll are packed into one axis vector in x, y, z order.
            objAxis = New Microsoft.DirectX.Vector3(Yaw, Pitch, Roll)
            ' Only the position is rotated, with LookAt as pivot. The target stays fixed.
            objNewPosition = MathHelpers.RotateAroundAxis(objPosition, objTarget, objAxis, True)
            ' Written back through the lock-on object, so any object shared as this camera's
            ' position moves too.
            .TargetPosition.TargetPosition = objNewPosition
        End With

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: PanCameraVertically
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Pans the current camera vertically in the specified amount of units. 
    ''' Positive = up
    ''' Negative = down
    ''' </summary>
    ''' <param name="Distance">The distance to pan</param>
    ''' ----------------------------------------------------------------------------
    Public Sub PanCameraVertically(ByVal Distance As Single)

        ' Does nothing while no camera is current.
        PanCameraVertically(mintCurrentCamera, Distance)

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: PanCameraVertically
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Pans the camera with the specified index vertically in the specified amount
    ''' of units.
    ''' Positive = up
    ''' Negative = down
    ''' </summary>
    ''' <param name="Index">The index into the camera storage</param>
    ''' <param name="Distance">The distance to pan</param>
    ''' ----------------------------------------------------------------------------
    Public Sub PanCameraVertically(ByVal Index As Integer, ByVal Distance As Single)

        ' Check if index is OK
        If Index < 0 Then Exit Sub
        If Index > (mobjCameras.Count - 1) Then Exit Sub

        ' Ok, lets start
        Dim objOffset As Vector3
        Dim objPoint As Vector3
        With mobjCameras.Item(Index)
            ' Orientation is not normalized, so the step is Distance times its length. Up (0,2,0)
            ' and Distance 3 give an offset of (0,6,0).
            objOffset = .Orientation
            ' Vector3 is a structure. Multiply and Add change this local copy, which is written
            ' back below.
            objOffset.Multiply(Distance)
            objPoint = .TargetPosition.TargetPosition
            objPoint.Add(objOffset)
            .TargetPosition.TargetPosition = objPoint
            objPoint = .LookAt
            ' Position and LookAt get the same offset, so the view direction is unchanged.
            objPoint.Add(objOffset)
            .LookAt = objPoint
        End With

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: PanCameraHorizontally
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Pans the current camera horizontally in the specified amount of units.
    ''' Positive = right
    ''' Negative = left
    ''' </summary>
    ''' <param name="Distance">The distance to pan</param>
    ''' ----------------------------------------------------------------------------
    Public Sub PanCameraHorizontally(ByVal Distance As Single)

        PanCameraHorizontally(mintCurrentCamera, Distance)

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: PanCameraHorizontally
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Pans the camera with the specified index horizontally in the specified amount
    ''' of units.
    ''' Positive = right
    ''' Negative = left
    ''' </summary>
    ''' <param name="Index">The index into the camera storage</param>
    ''' <param name="Distance">The distance to pan</param>
    ''' ----------------------------------------------------------------------------
    Public Sub PanCameraHorizontally(ByVal Index As Integer, ByVal Distance As Single)

        ' Check if index is OK
        If Index < 0 Then Exit Sub
        If Index > (mobjCameras.Count - 1) Then Exit Sub

        ' Ok, lets start
        Dim objOffset As Vector3
        Dim objPoint As Vector3
        With mobjCameras.Item(Index)
            ' The side vector is the normalized cross product of Orientation and the view vector,
            ' pointing right. Distance 0.5 gives an offset of length 0.5.
            objOffset = Vector3.Normalize(Vector3.Cross(.Orientation, Vector3.Subtract(.LookAt, .TargetPosition.TargetPosition)))
            objOffset.Multiply(Distance)
            objPoint = .TargetPosition.TargetPosition
            objPoint.Add(objOffset)
            .TargetPosition.TargetPosition = objPoint
            objPoint = .LookAt
            objPoint.Add(objOffset)
            ' Both points move by the same offset, so the camera keeps looking in the same
            ' direction.
            .LookAt = objPoint
        End With

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: MoveCameraBackward
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Moves the current camera backward the specified distance.
    ''' </summary>
    ''' <param name="Distance">The distance to move the camera, in units.</param>
    ''' ----------------------------------------------------------------------------
    Public Sub MoveCameraBackward(ByVal Distance As Single)

        ' Just make call
        MoveCameraBackward(mintCurrentCamera, Distance)


    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: MoveCameraBackward
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Moves the specified camera backward the specified distance.
    ''' </summary>
    ''' <param name="Index">The index into the camera storage</param>
    ''' <param name="Distance">The distance to move the camera, in units.</param>
    ''' ----------------------------------------------------------------------------
    Public Sub MoveCameraBackward(ByVal Index As Integer, ByVal Distance As Single)

        ' Check if index is OK
        If Index < 0 Then Exit Sub
        If Index > (mobjCameras.Count - 1) Then Exit Sub

        ' Get a reference to the camera
        Dim objView As Vector3
        Dim camCamera As Camera = mobjCameras.Item(Index)

        ' Calculate the view vector, and move camera zero point by it times the distance
        objView = Vector3.Subtract(camCamera.TargetPosition.TargetPosition, camCamera.LookAt)
        ' The step is a fraction of the current eye-to-target separation. Separation 10 and
        ' Distance 0.1 move the camera 1 unit away from the target.
        objView = Vector3.Multiply(objView, Distance)
        camCamera.TargetPosition.TargetPosition = Vector3.Add(camCamera.TargetPosition.TargetPosition, objView)
        ' Both points move together, so separation and direction are kept. A zero separation makes
        ' the move do nothing.
        camCamera.LookAt = Vector3.Add(camCamera.LookAt, objView)


    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: MoveCameraForward
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Moves the current camera forward the specified distance.
    ''' </summary>
    ''' <param name="Distance">The distance to move the camera, in units.</param>
    ''' ----------------------------------------------------------------------------
    Public Sub MoveCameraForward(ByVal Distance As Single)

        ' Just make call
        MoveCameraForward(mintCurrentCamera, Distance)

    End Sub

    ''' ----------------------------------------------------------------------------
    ''' Function	: MoveCameraForward
    ''' 
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Moves the specified camera forward the specified distance.
    ''' </summary>
    ''' <param name="Index">The index into the camera storage</param>
    ''' <param name="Distance">The distance to move the camera, in units.</param>
    ''' ----------------------------------------------------------------------------
    Public Sub MoveCameraForward(ByVal Index As Integer, ByVal Distance As Single)

        ' Check if index is OK
        If Index < 0 Then Exit Sub
        If Index > (mobjCameras.Count - 1) Then Exit Sub

        ' Get a reference to the camera
        Dim objView As Vector3
        Dim camCamera As Camera = mobjCameras.Item(Index)

        ' Calculate the view vector, and move camera zero point by it times the distance
        objView = Vector3.Subtract(camCamera.TargetPosition.TargetPosition, camCamera.LookAt)
        ' Same scaling as MoveCameraBackward, but subtracted. Separation 10 and Distance 0.1 move
        ' the camera 1 unit toward the target.
        objView = Vector3.Multiply(objView, Distance)
        camCamera.TargetPosition.TargetPosition = Vector3.Subtract(camCamera.TargetPosition.TargetPosition, objView)
        ' Both points move together, so the separation stays the same however far the camera
        ' travels.
        camCamera.LookAt = Vector3.Subtract(camCamera.LookAt, objView)


    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' Project	 : DX9T6
    ''' Class	 : CameraTarget
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Holds a ILockOnTarget structure that represents the camera target
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class CameraTarget
        Inherits LockOnTargetPosition

        ' Variables
        Public Parent As Camera

        Public Sub New(ByVal Parent As Camera)

            Me.New()
            ' Parent is set only through this constructor. The camera's default target is built
            ' without one.
            Me.Parent = Parent

        End Sub

        Public Sub New()
        End Sub

    End Class

    ''' -----------------------------------------------------------------------------
    ''' Project	 : DX9T6
    ''' Class	 : Camera
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Holds a camera, represented by its position, orientation and target position
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class Camera
        Implements ILockOnTarget

        ' Variables
        Public mobjPosition As ILockOnTarget = New LockOnTargetPosition
        ''' <summary>
        ''' Built without a Parent. Assigning Nothing to TargetLookAt replaces it with a target
        ''' whose Parent is this camera.
        ''' </summary>
        Public mobjTarget As ILockOnTarget = New CameraTarget
        Public mobjOrientation As ILockOnTarget = New LockOnTargetPosition
        ''' <summary>
        ''' The default field of view is 90 degrees converted to radians.
        ''' </summary>
        Public FieldOfView As Single = Geometry.DegreeToRadian(90.0F)
        Public NearPlane As Single = 1.0F
        Public FarPlane As Single = 1000.0F

        Public Property Orientation() As Microsoft.DirectX.Vector3
            Get
                Return mobjOrientation.TargetPosition
            End Get
            Set(ByVal value As Microsoft.DirectX.Vector3)
                ' Writes through to the lock-on object, so a target shared with another object
                ' moves both.
                mobjOrientation.TargetPosition = value
            End Set
        End Property

        Public Property TargetOrientation() As ILockOnTarget
            Get
                Return mobjOrientation
            End Get
            Set(ByVal value As ILockOnTarget)
                ' Assigning Nothing installs a fresh target at the zero vector, so the getter
                ' never returns Nothing.
                mobjOrientation = value
                ' Check if nothing to avoid crashes
                If mobjOrientation Is Nothing Then mobjOrientation = New LockOnTargetPosition
            End Set
        End Property

        Public Property LookAt() As Microsoft.DirectX.Vector3
            Get
                Return mobjTarget.TargetPosition
            End Get
            Set(ByVal value As Microsoft.DirectX.Vector3)
                ' Writes through to the target object, which may be shared with other objects.
                mobjTarget.TargetPosition = value
            End Set
        End Property

        Public Property TargetLookAt() As ILockOnTarget
            Get
                Return mobjTarget
            End Get
            Set(ByVal value As ILockOnTarget)
                ' Assigning Nothing installs a fresh CameraTarget at the zero vector, parented to
                ' this camera.
                mobjTarget = value
                ' Check if nothing to avoid crashes
                If mobjTarget Is Nothing Then mobjTarget = New CameraTarget(Me)
            End Set
        End Property

        ''' <summary>
        ''' Lets a camera itself be used as a lock-on target, reading and writing its position
        ''' object.
        ''' </summary>
        Private Property ILockOnTarget_TargetPosition() As Microsoft.DirectX.Vector3 Implements ILockOnTarget.TargetPosition
            Get
                Return mobjPosition.TargetPosition
            End Get
            Set(ByVal value As Microsoft.DirectX.Vector3)
                mobjPosition.TargetPosition = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the object itself. Assigning another ILockOnTarget makes the camera follow that
        ''' object's position until it is replaced.
        ''' </summary>
        Public Property TargetPosition() As ILockOnTarget
            Get
                Return mobjPosition
            End Get
            Set(ByVal value As ILockOnTarget)
                ' Assigning Nothing installs a fresh position at the zero vector, so the getter
                ' never returns Nothing.
                mobjPosition = value
                ' Check if nothing to avoid crashes
                If mobjPosition Is Nothing Then mobjPosition = New LockOnTargetPosition
            End Set
        End Property

    End Class

End Module
