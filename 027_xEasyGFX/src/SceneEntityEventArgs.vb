Option Explicit On
Option Strict On

''' <summary>
''' Event args class for single instance events.
''' </summary>
''' <remarks></remarks>
Public Class SceneEntityEventArgs
  Inherits System.ComponentModel.CancelEventArgs

  ''' <summary>
  ''' New instance.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngValue As ISceneEntity

  Public Property Value() As ISceneEntity
    Get
      Return msngValue
    End Get
    Set(ByVal Value As ISceneEntity)
      ' AddChild adds whatever Value holds after BeforeAddChild, so setting it swaps the child.
      msngValue = Value
    End Set
  End Property

  ''' <summary>
  ''' Unlike the other single-value args, this derives from CancelEventArgs, so BeforeAddChild and
  ''' BeforeRemoveChild listeners can cancel.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  ''' <summary>
  ''' Creates a new SceneEntityEventArgs.
  ''' </summary>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal NewValue As ISceneEntity)
    Me.New()
    Value = NewValue
  End Sub

  ''' <summary>
  ''' Creates a new SceneEntityEventArgs.
  ''' </summary>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal Cancel As Boolean, ByVal NewValue As ISceneEntity)
    ' Cancel is set by the base constructor before Value is stored.
    Me.New(Cancel)
    Value = NewValue
  End Sub
End Class
