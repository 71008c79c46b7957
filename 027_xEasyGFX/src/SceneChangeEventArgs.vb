Option Strict On
Option Explicit On

''' <summary>
''' Event args for changing a scene.
''' </summary>
''' <remarks></remarks>
Public Class SceneChangeEventArgs
  Inherits System.ComponentModel.CancelEventArgs

  ''' <summary>
  ''' Old scene.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngOldValue As Scene

  ''' <summary>
  ''' Old scene.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property OldValue() As Scene
    Get
      Return msngOldValue
    End Get
    Set(ByVal Value As Scene)
      msngOldValue = Value
    End Set
  End Property

  ''' <summary>
  ''' New scene.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngNewValue As Scene

  ''' <summary>
  ''' New scene.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property NewValue() As Scene
    Get
      Return msngNewValue
    End Get
    Set(ByVal Value As Scene)
      ' The setter is public, so a listener can replace the proposed scene.
      msngNewValue = Value
    End Set
  End Property

  ''' <summary>
  ''' Cancel starts False, so the scene change proceeds unless a listener sets it to True.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates a new SceneChangeEventArgs instance.
  ''' </summary>
  ''' <param name="Cancel"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  ''' <summary>
  ''' Creates a new SceneChangeEventArgs instance.
  ''' </summary>
  ''' <param name="OldValue"></param>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal OldValue As Scene, ByVal NewValue As Scene)
    ' Both scenes are stored as given, with no Nothing check, and they may be the same instance.
    Me.New()
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub

  ''' <summary>
  ''' Creates a new SceneChangeEventArgs instance.
  ''' </summary>
  ''' <param name="Cancel"></param>
  ''' <param name="OldValue"></param>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As Scene, ByVal NewValue As Scene)
    ' Cancel is assigned by the base constructor first, so passing True marks the change
    ' canceled before listeners see it.
    Me.New(Cancel)
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
End Class
