Option Explicit On
Option Strict On

''' <summary>
''' Event args for changing a viewport.
''' </summary>
''' <remarks></remarks>
Public Class ViewportChangeEventArgs
  Inherits System.ComponentModel.CancelEventArgs

  ''' <summary>
  ''' Old viewport.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngOldValue As Viewport

  ''' <summary>
  ''' Old viewport.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property OldValue() As Viewport
    Get
      Return msngOldValue
    End Get
    Set(ByVal Value As Viewport)
      msngOldValue = Value
    End Set
  End Property

  ''' <summary>
  ''' New viewport.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngNewValue As Viewport

  ''' <summary>
  ''' New viewport.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property NewValue() As Viewport
    Get
      Return msngNewValue
    End Get
    Set(ByVal Value As Viewport)
      ' The setter is public, so a listener may substitute a different viewport for the one
      ' proposed.
      msngNewValue = Value
    End Set
  End Property

  ''' <summary>
  ''' Cancel starts False, so the viewport change proceeds unless a listener sets it.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates a new ViewportChangeEventArgs instance.
  ''' </summary>
  ''' <param name="Cancel"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal Cancel As Boolean)
    MyBase.New(Cancel)
  End Sub

  ''' <summary>
  ''' Creates a new ViewportChangeEventArgs instance.
  ''' </summary>
  ''' <param name="OldValue"></param>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal OldValue As Viewport, ByVal NewValue As Viewport)
    ' Both viewports are stored as given. Nothing is accepted for either, and both may be the
    ' same object.
    Me.New()
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub

  ''' <summary>
  ''' Creates a new ViewportChangeEventArgs instance.
  ''' </summary>
  ''' <param name="Cancel"></param>
  ''' <param name="OldValue"></param>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal Cancel As Boolean, ByVal OldValue As Viewport, ByVal NewValue As Viewport)
    ' The base constructor sets Cancel before the values are assigned, so True starts the change
    ' as already canceled.
    Me.New(Cancel)
    Me.OldValue = OldValue
    Me.NewValue = NewValue
  End Sub
End Class
