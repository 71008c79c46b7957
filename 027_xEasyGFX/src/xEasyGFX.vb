''' <summary>
''' Holds three name-keyed registries, for viewports, graphics devices and scenes, and hands out a
''' shared instance through GetSingletonInstance. The properties return the live dictionaries, so
''' callers add and remove entries on them directly. Only graphics devices have a factory method
''' here, and it builds each device with a reference back to this instance.
''' </summary>
Public Class xEasyGFX
#Region "Singleton Functions"
    Shared Function GetSingletonInstance() As xEasyGFX
        ' A Static local is initialized on the first call only, so every later call returns that
        ' same object.
        Static xDXTools As New xEasyGFX
        Return xDXTools
    End Function
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Each dictionary uses the default string comparer, so names are matched ordinally and
    ''' case-sensitively.
    ''' </summary>
    Protected Friend mobjViewports As New Dictionary(Of String, IViewport)
    Protected Friend mobjGFX As New Dictionary(Of String, GraphicsDevice)
    Protected Friend mobjScenes As New Dictionary(Of String, Scene)
#End Region

#Region "Public Properties"
    Public ReadOnly Property Scenes() As Dictionary(Of String, Scene)
        Get
            Return mobjScenes
        End Get
    End Property

    Public ReadOnly Property GraphicDevices() As Dictionary(Of String, GraphicsDevice)
        Get
            Return mobjGFX
        End Get
    End Property

    Public ReadOnly Property Viewports() As Dictionary(Of String, IViewport)
        Get
            Return mobjViewports
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Creates a graphics device that refers back to this instance and stores it in
    ''' GraphicDevices under DeviceName.
    ''' </summary>
    Public Sub CreateNewGraphicsDevice(ByVal DeviceName As String, ByVal Adapter As Integer, ByVal Windowed As Boolean)
        ' The device is constructed before Add runs, so a duplicate DeviceName still creates a
        ' device and then throws ArgumentException, and a Nothing name throws
        ' ArgumentNullException.
        mobjGFX.Add(DeviceName, New GraphicsDevice(Me))
    End Sub


#End Region
End Class
