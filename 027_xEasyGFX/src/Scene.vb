Option Explicit On
Option Strict On

''' <summary>
''' Scene class.
''' </summary>
''' <remarks></remarks>
Public Class Scene
  Implements IDXToolsReference

  Public Event AfterRootChange(ByVal sender As Object, ByVal e As SceneEntityEventArgs)
  Public Event BeforeRootXChange(ByVal sender As Object, ByVal e As SceneEntityChangeEventArgs)

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' The root scene object.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend mobjSceneRoot As ISceneEntity

  ''' <summary>
  ''' The root scene object.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property Root() As ISceneEntity
    Get
      Return mobjSceneRoot
    End Get
    Set(ByVal Value As ISceneEntity)
      ' Stored as given, Nothing included.
      mobjSceneRoot = Value
    End Set
  End Property

  ''' <summary>
  ''' xEasyGFX reference.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend mobjGFX As xEasyGFX

#Region " IDXToolsReference "

  Public ReadOnly Property DXToolsReference() As xEasyGFX Implements IDXToolsReference.DXToolsReference
    Get
      ' Scene has only a default constructor, so this is Nothing until the Protected Friend
      ' field is set.
      Return mobjGFX
    End Get
  End Property

#End Region

  ''' <summary>
  ''' List of cameras.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend mobjCameras As New Generic.Dictionary(Of String, Camera)

  ''' <summary>
  ''' List of cameras.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Cameras() As Generic.Dictionary(Of String, Camera)
    Get
      ' This returns the live dictionary, so callers add and remove cameras directly. Keys
      ' compare case-sensitively, and adding a duplicate or Nothing key throws.
      Return mobjCameras
    End Get
  End Property

  ''' <summary>
  ''' The current camera.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend mobjCurrentCamera As Camera

  ''' <summary>
  ''' The current camera.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property CurrentCamera() As Camera
    Get
      Return mobjCurrentCamera
    End Get
    Set(ByVal Value As Camera)
      ' The camera is stored as given. It need not be a value in Cameras, and Nothing is
      ' allowed.
      mobjCurrentCamera = Value
    End Set
  End Property

End Class 
