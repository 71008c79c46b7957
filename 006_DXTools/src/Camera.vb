' Keeps a module-wide dictionary of named cameras and turns the chosen one into Direct3D view and
' projection matrices for the current device and viewport. Each camera holds a position, a look-at
' point, an up vector and projection settings. Most public methods come in pairs: one takes a
' camera name and does the work, and the other passes mstrCurrentCamera to it. Most name-taking
' methods first swap the CURRENTCAMERA sentinel for the current name, then return False if the
' name is not a key, so callers test a Boolean instead of catching exceptions. Editing a camera
' changes only stored numbers; the device sees them when ApplyCamera runs, directly or through
' SetCurrentCamera.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Public Module Cameras
    ''' <summary>
    ''' Plain data holder that stores each vector as three separate Single fields. The Vector3
    ''' properties below only pack and unpack those fields, so a vector read from a property is a
    ''' copy, and changing that copy does not change the camera.
    ''' </summary>
    Friend Class Camera
        Public PositionX As Single
        Public PositionY As Single
        Public PositionZ As Single
        Public LookAtX As Single
        Public LookAtY As Single
        Public LookAtZ As Single
        ''' <summary>
        ''' Passed as the up vector of Matrix.LookAtLH in ApplyCamera and GetCameraViewMatrix, and
        ''' used as the offset direction by PanCameraVertically. It is never normalized here.
        ''' </summary>
        Public OrientationX As Single
        Public OrientationY As Single
        Public OrientationZ As Single
        ''' <summary>
        ''' These defaults matter only for a Camera created directly with New, because AddCamera
        ''' overwrites all three with its arguments. FieldOfView goes straight to
        ''' Matrix.PerspectiveFovLH, which reads it as a vertical angle in radians.
        ''' </summary>
        Public FieldOfView As Single = Geometry.DegreeToRadian(90)
        Public NearPlane As Single = 0.0F
        Public FarPlane As Single = 10000.0F

        Private mstrName As String
        ''' <summary>
        ''' Setting the name also re-keys the camera in mobjCameras: the entry under the old name is
        ''' removed and the camera is added under the new one. A camera created by AddCamera starts
        ''' with no name, so its first set adds a second key and leaves the AddCamera key in place.
        ''' Dictionary.Add throws when the new name is already a key, and by that point the old key
        ''' has already been removed.
        ''' </summary>
        Public Property Name() As String
            Get
                Return Me.mstrName
            End Get
            Set(ByVal Value As String)
                ' Nothing and all-whitespace names both raise ArgumentNullException before
                ' anything changes, so the dictionary is touched only for a usable name.
                If Value Is Nothing Then
                    Throw New ArgumentNullException("Value")
                End If
                ' Make sure it's not an empty string
                If Value.Trim = String.Empty Then
                    Throw New ArgumentNullException("Value")
                End If
                If mobjCameras IsNot Nothing Then
                    ' The old key is removed only when this camera already had a name that is
                    ' still a key. After ChangeCameraName has moved the camera, for example, the
                    ' old name is gone and nothing is removed.
                    If Me.mstrName IsNot Nothing Then
                        If mobjCameras.ContainsKey(Me.mstrName) Then
                            ' Remove it so we can add it back under a correct name
                            mobjCameras.Remove(Me.mstrName)
                        End If
                    End If
                End If
                Me.mstrName = Value
                If mobjCameras IsNot Nothing Then
                    mobjCameras.Add(Me.mstrName, Me)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Orientation, LookAt and Position each build a new Vector3 on read and copy X, Y and Z on
        ''' write; they hold no state of their own.
        ''' </summary>
        Public Property Orientation() As Vector3
            Get
                Return New Vector3(Me.OrientationX, Me.OrientationY, Me.OrientationZ)
            End Get
            Set(ByVal Value As Vector3)
                Me.OrientationX = Value.X
                Me.OrientationY = Value.Y
                Me.OrientationZ = Value.Z
            End Set
        End Property

        Public Property LookAt() As Vector3
            Get
                Return New Vector3(Me.LookAtX, Me.LookAtY, Me.LookAtZ)
            End Get
            Set(ByVal Value As Vector3)
                Me.LookAtX = Value.X
                Me.LookAtY = Value.Y
                Me.LookAtZ = Value.Z
            End Set
        End Property
        Public Property Position() As Vector3
            Get
                Return New Vector3(Me.PositionX, Me.PositionY, Me.PositionZ)
            End Get
            Set(ByVal Value As Vector3)
                Me.PositionX = Value.X
                Me.PositionY = Value.Y
                Me.PositionZ = Value.Z
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Sentinel name that most name-taking methods replace with mstrCurrentCamera before the
    ''' lookup. The Return* overloads, RemoveCamera and CameraExists do not replace it, so for them
    ''' it is an ordinary key.
    ''' </summary>
    Public Const CURRENTCAMERA As String = "{937909CB-A866-4cf4-BB8E-2A57304DB9E6}"

    ''' <summary>
    ''' Every camera lives here, keyed by name. The default string comparer makes keys
    ''' case-sensitive, so "Main" and "main" are two cameras.
    ''' </summary>
    Friend mobjCameras As New Dictionary(Of String, Camera)
    ''' <summary>
    ''' Starts empty and is not cleared by RemoveCamera or RemoveAllCameras, so it can name a camera
    ''' that no longer exists. Lookups through it then fail, and the methods return False or zero
    ''' values.
    ''' </summary>
    Friend mstrCurrentCamera As String = ""

    ''' <summary>
    ''' Passes mstrCurrentCamera itself, so no sentinel swap is involved.
    ''' </summary>
    Public Function ApplyCamera() As Boolean
        Return ApplyCamera(mstrCurrentCamera)
    End Function

    Public Function CameraExists(ByVal Name As String) As Boolean
        Return mobjCameras.ContainsKey(Name)
    End Function

    ''' <summary>
    ''' Writes the camera's view and projection matrices into the current device's transform state.
    ''' Returns False when the device is missing, not yet initialised, or the camera name is
    ''' unknown; only the missing-device case is reported through SpecifyError. The view uses
    ''' Position, LookAt and Orientation as eye, target and up.
    ''' </summary>
    Public Function ApplyCamera(ByVal Name As String) As Boolean
        If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
            Call SpecifyError("DXTools.Cameras.ApplyCamera", "A device with that name has not been initilized yet!")
            Return False
        Else
            Dim objDevice As GraphicsDevice = mobjDevices(mstrCurrentDevice)
            If Not objDevice.mblnHasBeenInit Then
                Return False
            End If
            Dim sngAspectRatio As Single
            Dim objCamera As Camera
            Dim objViewport As Viewport
            ' Passing this value resolves to the current camera. Every name-taking method below
            ' does the same swap before looking the name up.
            If Name = CURRENTCAMERA Then
                Name = mstrCurrentCamera
            End If
            If Not DXTools.Cameras.mobjCameras.ContainsKey(Name) Then
                Return False
            End If
            objCamera = mobjCameras(Name)
            objDevice.mobjDevice.Transform.View = Matrix.LookAtLH(objCamera.Position, objCamera.LookAt, objCamera.Orientation)
            objViewport = mobjViewports(mstrCurrentViewport)
            ' Width divided by height, e.g. an 800 by 600 viewport gives 1.333. The viewport of
            ' mstrCurrentViewport is used whichever camera is named.
            sngAspectRatio = objViewport.Viewport.Width / objViewport.Viewport.Height
            ' The camera supplies the vertical angle and the near and far depth bounds; the
            ' viewport supplies only the aspect ratio.
            objDevice.mobjDevice.Transform.Projection = Matrix.PerspectiveFovLH(objCamera.FieldOfView, sngAspectRatio, objCamera.NearPlane, objCamera.FarPlane)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Computes the projection matrix ApplyCamera would set and returns it in M, without touching
    ''' the device. M is left as passed when False is returned. An initialised current device is
    ''' still required, and the current viewport still gives the aspect ratio.
    ''' </summary>
    Public Function GetCameraProjectionMatrix(ByVal Name As String, ByRef M As Matrix) As Boolean
        If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
            Call SpecifyError("DXTools.Cameras.GetCameraProjectionMatrix", "A device with that name has not been initilized yet!")
            Return False
        Else
            Dim objDevice As GraphicsDevice = mobjDevices(mstrCurrentDevice)
            If Not objDevice.mblnHasBeenInit Then
                Return False
            End If
            Dim sngAspectRatio As Single
            Dim objCamera As Camera
            Dim objViewport As Viewport
            If Name = CURRENTCAMERA Then
                Name = mstrCurrentCamera
            End If
            If Not DXTools.Cameras.mobjCameras.ContainsKey(Name) Then
                Return False
            End If
            objCamera = mobjCameras(Name)
            objViewport = mobjViewports(mstrCurrentViewport)
            sngAspectRatio = objViewport.Viewport.Width / objViewport.Viewport.Height
            M = Matrix.PerspectiveFovLH(objCamera.FieldOfView, sngAspectRatio, objCamera.NearPlane, objCamera.FarPlane)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns in M the view matrix ApplyCamera would set, without touching the device. The device
    ''' checks still apply even though the matrix comes from camera data alone, so this returns
    ''' False until the current device is initialised.
    ''' </summary>
    Public Function GetCameraViewMatrix(ByVal Name As String, ByRef M As Matrix) As Boolean
        If Not mobjDevices.ContainsKey(mstrCurrentDevice) Then
            Call SpecifyError("DXTools.Cameras.GetCameraProjectionMatrix", "A device with that name has not been initilized yet!")
            Return False
        Else
            Dim objDevice As GraphicsDevice = mobjDevices(mstrCurrentDevice)
            If Not objDevice.mblnHasBeenInit Then
                Return False
            End If
            Dim objCamera As Camera
            If Name = CURRENTCAMERA Then
                Name = mstrCurrentCamera
            End If
            If Not DXTools.Cameras.mobjCameras.ContainsKey(Name) Then
                Return False
            End If
            objCamera = mobjCameras(Name)
            M = Matrix.LookAtLH(objCamera.Position, objCamera.LookAt, objCamera.Orientation)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Moves a camera to a new key. Name is ByRef, so a variable passed holding CURRENTCAMERA comes
    ''' back set to the resolved current name. Renaming a camera to its own name fails, because
    ''' Value is then already a key.
    ''' </summary>
    Public Function ChangeCameraName(ByRef Name As String, ByVal Value As String) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        ' Both keys are checked before anything is removed, so a failed rename leaves the
        ' dictionary unchanged. The camera's own Name is not updated.
        If mobjCameras.ContainsKey(Value) Then
            Return False
        End If
        Dim objCamera As Camera = mobjCameras(Name)
        Call mobjCameras.Remove(Name)
        Call mobjCameras.Add(Value, objCamera)
        ' Compared against the resolved name, so a rename done through the sentinel also moves the
        ' current-camera name and the current camera is still found.
        If mstrCurrentCamera = Name Then mstrCurrentCamera = Value
        Return True
    End Function

    ''' <summary>
    ''' Fills Names with a fresh array sized to the camera count and copies the keys in the
    ''' dictionary's enumeration order. With no cameras, the bounds 0 To -1 give an empty array, not
    ''' Nothing. Always returns True.
    ''' </summary>
    Public Function GetCameraNames(ByRef Names() As String) As Boolean
        Names = Nothing
        ReDim Names(0 To mobjCameras.Count - 1)
        mobjCameras.Keys.CopyTo(Names, 0)
        Return True
    End Function

    ''' <summary>
    ''' Empties the dictionary but leaves mstrCurrentCamera set. Current-camera calls then return
    ''' False until a camera is added under that name again.
    ''' </summary>
    Public Sub RemoveAllCameras()
        Call mobjCameras.Clear()
    End Sub

    Public Function GetNumberOfCameras() As Integer
        Return mobjCameras.Count
    End Function

    Public Function GetCurrentCamera() As String
        Return mstrCurrentCamera
    End Function

    ''' <summary>
    ''' Makes an existing camera current and, by default, applies it at once. The result says only
    ''' whether the name was found: a False from ApplyCamera, such as for an uninitialised device,
    ''' is ignored and True is still returned.
    ''' </summary>
    Public Function SetCurrentCamera(ByVal Name As String, Optional ByVal ApplyCamera As Boolean = True) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not DXTools.Cameras.mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        mstrCurrentCamera = Name
        If ApplyCamera Then
            Call DXTools.Cameras.ApplyCamera(Name)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Removes by exact key, with no sentinel swap. If the removed camera was current,
    ''' mstrCurrentCamera keeps its name, so current-camera calls fail until another camera is made
    ''' current.
    ''' </summary>
    Public Function RemoveCamera(ByVal Name As String) As Boolean
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        Call mobjCameras.Remove(Name)
        Return True
    End Function

    ''' <summary>
    ''' Packs the nine coordinates into three vectors and forwards everything to the Vector3
    ''' overload.
    ''' </summary>
    Public Function AddCamera(ByVal Name As String, ByVal X As Single, ByVal Y As Single, ByVal Z As Single, _
                              ByVal LookAtX As Single, ByVal LookAtY As Single, ByVal LookAtZ As Single, _
                              ByVal OrientationX As Single, ByVal OrientationY As Single, ByVal OrientationZ As Single, _
                              ByVal FOV As Single, ByVal NearPlane As Single, ByVal FarPlane As Single, _
                              Optional ByVal SetAsCurrent As Boolean = False) As Boolean
        Return AddCamera(Name, New Vector3(X, Y, Z), New Vector3(LookAtX, LookAtY, LookAtZ), New Vector3(OrientationX, OrientationY, OrientationZ), FOV, NearPlane, FarPlane, SetAsCurrent)
    End Function

    ''' <summary>
    ''' Stores a new camera under Name, or returns False if the name is taken. The new Camera's own
    ''' Name property is not set. SetAsCurrent only records the name; nothing reaches the device
    ''' until ApplyCamera or SetCurrentCamera runs.
    ''' </summary>
    Public Function AddCamera(ByVal Name As String, ByVal Position As Vector3, ByVal LookAt As Vector3, ByVal Orientation As Vector3, _
                              ByVal FOV As Single, ByVal NearPlane As Single, ByVal FarPlane As Single, _
                              Optional ByVal SetAsCurrent As Boolean = False) As Boolean
        ' The sentinel resolves to the current name, which usually already exists, so the call
        ' fails. Before any camera is current, the key becomes the empty string.
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        Dim objCamera As New Camera
        objCamera.Position = Position
        objCamera.LookAt = LookAt
        objCamera.Orientation = Orientation
        objCamera.FieldOfView = FOV
        objCamera.NearPlane = NearPlane
        objCamera.FarPlane = FarPlane
        Call mobjCameras.Add(Name, objCamera)

        If SetAsCurrent Then
            mstrCurrentCamera = Name
        End If
        Return True
    End Function

    ''' <summary>
    ''' The Vector3 overloads below only split the vector into X, Y and Z and call the scalar
    ''' overloads further down, which hold the logic.
    ''' </summary>
    Public Function SetCameraOrientation(ByVal Value As Vector3) As Boolean
        Return SetCameraOrientation(mstrCurrentCamera, Value.X, Value.Y, Value.Z)
    End Function
    Public Function SetCameraOrientation(ByVal Name As String, ByVal Value As Vector3) As Boolean
        Return SetCameraOrientation(Name, Value.X, Value.Y, Value.Z)
    End Function
    ''' <summary>
    ''' Value.X, Value.Y and Value.Z are fields, so they are passed by reference, and the scalar
    ''' overload writes straight into the caller's vector.
    ''' </summary>
    Public Function GetCameraOrientation(ByRef Value As Vector3) As Boolean
        Return GetCameraOrientation(Value.X, Value.Y, Value.Z)
    End Function
    Public Function GetCameraOrientation(ByVal Name As String, ByRef Value As Vector3) As Boolean
        Return GetCameraOrientation(Name, Value.X, Value.Y, Value.Z)
    End Function

    Public Function SetCameraLookAt(ByVal Value As Vector3) As Boolean
        Return SetCameraLookAt(mstrCurrentCamera, Value.X, Value.Y, Value.Z)
    End Function
    Public Function SetCameraLookAt(ByVal Name As String, ByVal Value As Vector3) As Boolean
        Return SetCameraLookAt(Name, Value.X, Value.Y, Value.Z)
    End Function
    Public Function GetCameraLookAt(ByRef Value As Vector3) As Boolean
        Return GetCameraLookAt(Value.X, Value.Y, Value.Z)
    End Function
    Public Function GetCameraLookAt(ByVal Name As String, ByRef Value As Vector3) As Boolean
        Return GetCameraLookAt(Name, Value.X, Value.Y, Value.Z)
    End Function

    Public Function SetCameraPosition(ByVal Value As Vector3) As Boolean
        Return SetCameraPosition(mstrCurrentCamera, Value.X, Value.Y, Value.Z)
    End Function
    Public Function SetCameraPosition(ByVal Name As String, ByVal Value As Vector3) As Boolean
        Return SetCameraPosition(Name, Value.X, Value.Y, Value.Z)
    End Function
    Public Function GetCameraPosition(ByRef Value As Vector3) As Boolean
        Return GetCameraPosition(mstrCurrentCamera, Value.X, Value.Y, Value.Z)
    End Function
    Public Function GetCameraPosition(ByVal Name As String, ByRef Value As Vector3) As Boolean
        Return GetCameraPosition(Name, Value.X, Value.Y, Value.Z)
    End Function

    ''' <summary>
    ''' The Return* functions give the value directly instead of a Boolean. For a missing camera,
    ''' Return Nothing yields the type's default, a zero vector or 0, which looks the same as a
    ''' stored zero.
    ''' </summary>
    Public Function ReturnCameraPosition() As Vector3
        If Not mobjCameras.ContainsKey(mstrCurrentCamera) Then
            Return Nothing
        End If
        Return mobjCameras(mstrCurrentCamera).Position
    End Function

    Public Function ReturnCameraLookAt() As Vector3
        If Not mobjCameras.ContainsKey(mstrCurrentCamera) Then
            Return Nothing
        End If
        Return mobjCameras(mstrCurrentCamera).LookAt
    End Function

    Public Function ReturnCameraOrientation() As Vector3
        If Not mobjCameras.ContainsKey(mstrCurrentCamera) Then
            Return Nothing
        End If
        Return mobjCameras(mstrCurrentCamera).Orientation
    End Function

    Public Function ReturnCameraFarPlane() As Single
        If Not mobjCameras.ContainsKey(mstrCurrentCamera) Then
            Return Nothing
        End If
        Return mobjCameras(mstrCurrentCamera).FarPlane
    End Function

    Public Function ReturnCameraNearPlane() As Single
        If Not mobjCameras.ContainsKey(mstrCurrentCamera) Then
            Return Nothing
        End If
        Return mobjCameras(mstrCurrentCamera).NearPlane
    End Function

    Public Function ReturnCameraFieldOfView() As Single
        If Not mobjCameras.ContainsKey(mstrCurrentCamera) Then
            Return Nothing
        End If
        Return mobjCameras(mstrCurrentCamera).FieldOfView
    End Function
    ''' <summary>
    ''' Same result as ReturnCameraFieldOfView.
    ''' </summary>
    Public Function ReturnCameraFOV() As Single
        If Not mobjCameras.ContainsKey(mstrCurrentCamera) Then
            Return Nothing
        End If
        Return mobjCameras(mstrCurrentCamera).FieldOfView
    End Function

    ''' <summary>
    ''' Name is looked up as given, so passing CURRENTCAMERA finds nothing unless a camera was
    ''' stored under that exact key.
    ''' </summary>
    Public Function ReturnCameraPosition(ByVal Name As String) As Vector3
        If Not mobjCameras.ContainsKey(Name) Then
            Return Nothing
        End If
        Return mobjCameras(Name).Position
    End Function

    Public Function ReturnCameraLookAt(ByVal Name As String) As Vector3
        If Not mobjCameras.ContainsKey(Name) Then
            Return Nothing
        End If
        Return mobjCameras(Name).LookAt
    End Function

    Public Function ReturnCameraOrientation(ByVal Name As String) As Vector3
        If Not mobjCameras.ContainsKey(Name) Then
            Return Nothing
        End If
        Return mobjCameras(Name).Orientation
    End Function

    Public Function ReturnCameraFarPlane(ByVal Name As String) As Single
        If Not mobjCameras.ContainsKey(Name) Then
            Return Nothing
        End If
        Return mobjCameras(Name).FarPlane
    End Function

    Public Function ReturnCameraNearPlane(ByVal Name As String) As Single
        If Not mobjCameras.ContainsKey(Name) Then
            Return Nothing
        End If
        Return mobjCameras(Name).NearPlane
    End Function

    Public Function ReturnCameraFieldOfView(ByVal Name As String) As Single
        If Not mobjCameras.ContainsKey(Name) Then
            Return Nothing
        End If
        Return mobjCameras(Name).FieldOfView
    End Function
    Public Function ReturnCameraFOV(ByVal Name As String) As Single
        If Not mobjCameras.ContainsKey(Name) Then
            Return Nothing
        End If
        Return mobjCameras(Name).FieldOfView
    End Function

    Public Function SetCameraOrientation(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As Boolean
        Return SetCameraOrientation(mstrCurrentCamera, X, Y, Z)
    End Function
    ''' <summary>
    ''' Stores the up vector without normalizing it. PanCameraVertically then moves by Distance
    ''' times the vector's length.
    ''' </summary>
    Public Function SetCameraOrientation(ByVal Name As String, ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        With mobjCameras(Name)
            Dim objOrientation As New Vector3(X, Y, Z)
            .Orientation = objOrientation
            Return True
        End With
    End Function
    Public Function GetCameraOrientation(ByRef X As Single, ByRef Y As Single, ByRef Z As Single) As Boolean
        Return GetCameraOrientation(mstrCurrentCamera, X, Y, Z)
    End Function
    ''' <summary>
    ''' X, Y and Z are written only when the camera is found; on False they keep whatever the caller
    ''' passed in.
    ''' </summary>
    Public Function GetCameraOrientation(ByVal Name As String, ByRef X As Single, ByRef Y As Single, ByRef Z As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        With mobjCameras(Name)
            Dim objOrientation As Vector3 = .Orientation
            X = objOrientation.X
            Y = objOrientation.Y
            Z = objOrientation.Z
            Return True
        End With
    End Function

    Public Function SetCameraLookAt(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As Boolean
        Return SetCameraLookAt(mstrCurrentCamera, X, Y, Z)
    End Function
    ''' <summary>
    ''' Sets the target directly. It must differ from Position for MoveCameraForward and
    ''' MoveCameraBackward, which divide by the distance between the two points.
    ''' </summary>
    Public Function SetCameraLookAt(ByVal Name As String, ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        With mobjCameras(Name)
            Dim objLookAt As New Vector3(X, Y, Z)
            .LookAt = objLookAt
            Return True
        End With
    End Function
    Public Function GetCameraLookAt(ByRef X As Single, ByRef Y As Single, ByRef Z As Single) As Boolean
        Return GetCameraLookAt(mstrCurrentCamera, X, Y, Z)
    End Function
    Public Function GetCameraLookAt(ByVal Name As String, ByRef X As Single, ByRef Y As Single, ByRef Z As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        With mobjCameras(Name)
            Dim objLookAt As Vector3 = .LookAt
            X = objLookAt.X
            Y = objLookAt.Y
            Z = objLookAt.Z
            Return True
        End With
    End Function

    Public Function SetCameraPosition(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As Boolean
        Return SetCameraPosition(mstrCurrentCamera, X, Y, Z)
    End Function
    ''' <summary>
    ''' Moves only the eye. LookAt stays where it is, so the view direction turns toward the
    ''' unchanged target.
    ''' </summary>
    Public Function SetCameraPosition(ByVal Name As String, ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        With mobjCameras(Name)
            Dim objPos As New Vector3(X, Y, Z)
            .Position = objPos
            Return True
        End With
    End Function
    Public Function GetCameraPosition(ByRef X As Single, ByRef Y As Single, ByRef Z As Single) As Boolean
        Return GetCameraPosition(mstrCurrentCamera, X, Y, Z)
    End Function
    Public Function GetCameraPosition(ByVal Name As String, ByRef X As Single, ByRef Y As Single, ByRef Z As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        With mobjCameras(Name)
            Dim objPos As Vector3 = .Position
            X = objPos.X
            Y = objPos.Y
            Z = objPos.Z
            Return True
        End With
    End Function

    ''' <summary>
    ''' Same effect as SetCameraFieldOfView. Both forms write FieldOfView and leave the device alone
    ''' until the camera is applied.
    ''' </summary>
    Public Function SetCameraFOV(ByVal Value As Single) As Boolean
        Return SetCameraFieldOfView(mstrCurrentCamera, Value)
    End Function
    Public Function SetCameraFOV(ByVal Name As String, ByVal Value As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        mobjCameras(Name).FieldOfView = Value
        Return True
    End Function
    Public Function SetCameraFieldOfView(ByVal Value As Single) As Boolean
        Return SetCameraFieldOfView(mstrCurrentCamera, Value)
    End Function
    Public Function SetCameraFieldOfView(ByVal Name As String, ByVal Value As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        mobjCameras(Name).FieldOfView = Value
        Return True
    End Function
    Public Function GetCameraFieldOfView(ByRef Value As Single) As Boolean
        Return GetCameraFieldOfView(mstrCurrentCamera, Value)
    End Function
    Public Function GetCameraFieldOfView(ByVal Name As String, ByRef Value As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        Value = mobjCameras(Name).FieldOfView
        Return True
    End Function
    Public Function GetCameraFOV(ByRef Value As Single) As Boolean
        Return GetCameraFieldOfView(mstrCurrentCamera, Value)
    End Function
    Public Function GetCameraFOV(ByVal Name As String, ByRef Value As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        Value = mobjCameras(Name).FieldOfView
        Return True
    End Function

    Public Function SetCameraNearPlane(ByVal Value As Single) As Boolean
        Return SetCameraNearPlane(mstrCurrentCamera, Value)
    End Function
    ''' <summary>
    ''' Stored only; the new value reaches a projection matrix on the next ApplyCamera or
    ''' GetCameraProjectionMatrix call.
    ''' </summary>
    Public Function SetCameraNearPlane(ByVal Name As String, ByVal Value As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        mobjCameras(Name).NearPlane = Value
        Return True
    End Function
    Public Function GetCameraNearPlane(ByRef Value As Single) As Boolean
        Return GetCameraNearPlane(mstrCurrentCamera, Value)
    End Function
    Public Function GetCameraNearPlane(ByVal Name As String, ByRef Value As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        Value = mobjCameras(Name).NearPlane
        Return True
    End Function

    Public Function SetCameraFarPlane(ByVal Value As Single) As Boolean
        Return SetCameraFarPlane(mstrCurrentCamera, Value)
    End Function
    ''' <summary>
    ''' Same as SetCameraNearPlane, for the far end of the depth range.
    ''' </summary>
    Public Function SetCameraFarPlane(ByVal Name As String, ByVal Value As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        mobjCameras(Name).FarPlane = Value
        Return True
    End Function
    Public Function GetCameraFarPlane(ByRef Value As Single) As Boolean
        Return GetCameraFarPlane(mstrCurrentCamera, Value)
    End Function
    Public Function GetCameraFarPlane(ByVal Name As String, ByRef Value As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        Value = mobjCameras(Name).FarPlane
        Return True
    End Function

    'moves camera aiming location only
    Public Function RotateCamera(ByVal Yaw As Single, ByVal Pitch As Single, ByVal Roll As Single, Optional ByVal Absolute As Boolean = True, Optional ByVal Distance As Single = 1.0F) As Boolean
        Return RotateCamera(mstrCurrentCamera, Yaw, Pitch, Roll, Absolute, Distance)
    End Function
    ''' <summary>
    ''' With Absolute, LookAt is first reset to a point Distance units along +Z from Position, and
    ''' that point is rotated; e.g. Position (1, 2, 3) with Distance 1 gives (1, 2, 4) before
    ''' rotation. Without Absolute the current LookAt is rotated, so repeated calls add up. Position
    ''' is never changed.
    ''' </summary>
    Public Function RotateCamera(ByVal Name As String, ByVal Yaw As Single, ByVal Pitch As Single, ByVal Roll As Single, Optional ByVal Absolute As Boolean = True, Optional ByVal Distance As Single = 1.0F) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        With mobjCameras(Name)
            If Absolute Then
                ' LookAt must be copied from Position before Distance is added, because the +=
                ' acts on the LookAtZ field that this copy has just set.
                .LookAt = .Position
                .LookAtZ += Distance
            End If
            .LookAt = MathHelpers.RotateAroundAxis(.Position, .LookAt, New Vector3(Yaw, Pitch, Roll), True)
        End With
        Return True
    End Function
    Public Function PanCameraVertically(ByVal Distance As Single) As Boolean
        Return PanCameraVertically(mstrCurrentCamera, Distance)
    End Function
    ''' <summary>
    ''' Moves Position and LookAt by the same offset, Orientation times Distance, so the view
    ''' direction is kept. The offset is not normalized: with Orientation (0, 2, 0) and Distance 3,
    ''' both points move 6 units along +Y.
    ''' </summary>
    Public Function PanCameraVertically(ByVal Name As String, ByVal Distance As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        With mobjCameras(Name)
            ' Orientation returns a copy, so Multiply scales only this local vector and the
            ' camera's stored up vector stays unchanged.
            Dim objValue As Vector3 = .Orientation
            objValue.Multiply(Distance)
            .Position = Vector3.Add(objValue, .Position)
            .LookAt = Vector3.Add(objValue, .LookAt)
        End With
        Return True
    End Function
    Public Function PanCameraHorizontally(ByVal Distance As Single) As Boolean
        Return PanCameraHorizontally(mstrCurrentCamera, Distance)
    End Function
    ''' <summary>
    ''' Moves both points sideways along the cross product of the view direction and Orientation.
    ''' Neither vector is normalized, so the step grows with the distance to LookAt. For example,
    ''' Position (0, 0, 0), LookAt (0, 0, 10) and Orientation (0, 1, 0) give (-10, 0, 0), and
    ''' Distance 1 moves both points 10 units along -X.
    ''' </summary>
    Public Function PanCameraHorizontally(ByVal Name As String, ByVal Distance As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        With mobjCameras(Name)
            Dim objValue As Vector3 = Vector3.Cross(Vector3.Subtract(.LookAt, .Position), .Orientation)
            objValue.Multiply(Distance)
            .Position = Vector3.Add(.Position, objValue)
            .LookAt = Vector3.Add(objValue, .LookAt)
        End With
        Return True
    End Function
    Public Function MoveCameraBackward(ByVal Distance As Single) As Boolean
        Return MoveCameraBackward(mstrCurrentCamera, Distance)
    End Function
    ''' <summary>
    ''' Steps away from LookAt by exactly Distance. Position minus LookAt is scaled to length
    ''' Distance and added to both points, which keeps the view direction. Position and LookAt must
    ''' differ: a zero length makes the scale factor infinite or undefined, and the coordinates
    ''' become NaN.
    ''' </summary>
    Public Function MoveCameraBackward(ByVal Name As String, ByVal Distance As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        With mobjCameras(Name)
            Dim objValue As Vector3 = Vector3.Subtract(.Position, .LookAt)
            objValue = Vector3.Multiply(objValue, Distance / objValue.Length)
            .Position = Vector3.Add(.Position, objValue)
            .LookAt = Vector3.Add(.LookAt, objValue)
        End With
        Return True
    End Function
    Public Function MoveCameraForward(ByVal Distance As Single) As Boolean
        Return MoveCameraForward(mstrCurrentCamera, Distance)
    End Function
    ''' <summary>
    ''' Mirrors MoveCameraBackward by subtracting the same offset. With Position (0, 0, 0), LookAt
    ''' (0, 0, 10) and Distance 2, the offset (0, 0, -10) is scaled by 2 / 10 to (0, 0, -2).
    ''' Position then becomes (0, 0, 2) and LookAt (0, 0, 12); a negative Distance moves the camera
    ''' backward.
    ''' </summary>
    Public Function MoveCameraForward(ByVal Name As String, ByVal Distance As Single) As Boolean
        If Name = CURRENTCAMERA Then
            Name = mstrCurrentCamera
        End If
        If Not mobjCameras.ContainsKey(Name) Then
            Return False
        End If
        With mobjCameras(Name)
            Dim objValue As Vector3 = Vector3.Subtract(.Position, .LookAt)
            objValue = Vector3.Multiply(objValue, Distance / objValue.Length)
            .Position = Vector3.Subtract(.Position, objValue)
            .LookAt = Vector3.Subtract(.LookAt, objValue)
        End With
        Return True
    End Function

End Module
