Option Strict On
Option Explicit On

''' <summary>
''' Event args for changing a camera entity.
''' </summary>
''' <remarks></remarks>
Public Class CameraChangeEventArgs
  Inherits System.ComponentModel.CancelEventArgs

  ''' <summary>
  ''' Old camera.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngOldValue As Camera

  ''' <summary>
  ''' Old camera.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property OldValue() As Camera
    Get
      Return msngOldValue
    End Get
    Set(ByVal Value As Camera)
      msngOldValue = Value
    End Set
  End Property

  ''' <summary>
  ''' New Camera.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngNewValue As Camera

  ''' <summary>
  ''' New Camera.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property NewValue() As Camera
    Get
      Return msngNewValue
    End Get
    Set(ByVal Value As Camera)
      ' The setter is public, so a listener can swap the camera it was offered before the sender
      ' reads it back.
      msngNewValue = Value
    End Set
  End Property

  ''' <summary>
  ''' Cancel starts False, so the change goes ahead unless a listener sets it to True.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates a new CameraChangeEventArgs instance.
  ''' </summary>
  ''' <param name="Cancel"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  ''' <summary>
  ''' Creates a new CameraChangeEventArgs instance.
  ''' </summary>
  ''' <param name="OldValue"></param>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal OldValue As Camera, ByVal NewValue As Camera)
    ' Both cameras are stored as given, with no Nothing check, and they may be the same
    ' instance.
    Me.New()
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub

  ''' <summary>
  ''' Creates a new CameraChangeEventArgs instance.
  ''' </summary>
  ''' <param name="Cancel"></param>
  ''' <param name="OldValue"></param>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As Camera, ByVal NewValue As Camera)
    ' Cancel is set first by the base constructor, so passing True marks the change canceled
    ' before any listener runs.
    Me.New(Cancel)
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
End Class
