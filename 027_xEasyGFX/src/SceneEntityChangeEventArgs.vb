Option Explicit On
Option Strict On

''' <summary>
''' Event args for changing a scene entity.
''' </summary>
''' <remarks></remarks>
Public Class SceneEntityChangeEventArgs
  Inherits System.ComponentModel.CancelEventArgs

  ''' <summary>
  ''' Old ISceneEntity.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngOldValue As ISceneEntity

  ''' <summary>
  ''' Old ISceneEntity.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property OldValue() As ISceneEntity
    Get
      Return msngOldValue
    End Get
    Set(ByVal Value As ISceneEntity)
      msngOldValue = Value
    End Set
  End Property

  ''' <summary>
  ''' New ISceneEntity.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngNewValue As ISceneEntity

  ''' <summary>
  ''' New ISceneEntity.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property NewValue() As ISceneEntity
    Get
      Return msngNewValue
    End Get
    Set(ByVal Value As ISceneEntity)
      ' SceneEntityBase.Parent stores NewValue as read back after BeforeParentChange, so a
      ' listener's assignment here becomes the new parent.
      msngNewValue = Value
    End Set
  End Property

  ''' <summary>
  ''' Cancel starts False, so a parent change goes ahead unless a listener cancels it.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates a new SceneEntityChangeEventArgs instance.
  ''' </summary>
  ''' <param name="Cancel"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  ''' <summary>
  ''' Creates a new SceneEntityChangeEventArgs instance.
  ''' </summary>
  ''' <param name="OldValue"></param>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal OldValue As ISceneEntity, ByVal NewValue As ISceneEntity)
    ' Either entity may be Nothing. When an entity gets its first parent, OldValue is Nothing.
    Me.New()
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub

  ''' <summary>
  ''' Creates a new SceneEntityChangeEventArgs instance.
  ''' </summary>
  ''' <param name="Cancel"></param>
  ''' <param name="OldValue"></param>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As ISceneEntity, ByVal NewValue As ISceneEntity)
    ' The base constructor sets Cancel before the two entities are assigned.
    Me.New(Cancel)
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
End Class
