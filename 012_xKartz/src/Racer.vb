Public Class Racer
    Inherits Actor

#Region "Racer Variables"

    'speed related values
    Protected Friend mintSpeed As Single = 0
    ''' <summary>
    ''' A racer starts at rest with top speed 10 and acceleration and braking of 1; this class
    ''' enforces none of these values.
    ''' </summary>
    Protected Friend mintMaxSpeed As Single = 10
    Protected Friend mintAcceleration As Single = 1
    Protected Friend mintBreak As Single = 1
    'Forward Pointing Axis Angle
    Protected Friend msngDirection As Single = Microsoft.DirectX.Direct3D.Geometry.DegreeToRadian(0S)

    Protected Friend Mesh As String
    ''' <summary>
    ''' Has no default, so it stays 0 until set.
    ''' </summary>
    Protected Friend msngScale As Single    'mesh scale

    'mesh data
    Protected Friend mstrMeshName As String
    Protected Friend mstrName As String

    'Camera location data
    Protected Friend mobjCameraLocation As CommonBaseTypes.Vector


#End Region

#Region "Racer Functions"

    ''' <summary>
    ''' Sets and gets the direction the racer is pointing.
    ''' </summary>
    Public Property Direction() As Single
        Get

            Return msngDirection

        End Get
        Set(ByVal Value As Single)

            ' Radians, stored as given with no wrapping to 0–2π.
            msngDirection = Value

        End Set
    End Property

    Public Property CameraLocation() As CommonBaseTypes.Vector

        Get

            Return mobjCameraLocation

        End Get
        Set(ByVal Value As CommonBaseTypes.Vector)

            mobjCameraLocation = Value

        End Set
    End Property


#End Region


End Class
