Option Explicit On
Option Strict On

''' <summary>
''' Event args class for single instance events.
''' </summary>
''' <remarks></remarks>
Public Class ViewportEventArgs
  ''' <summary>
  ''' New instance.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngValue As Viewport

  Public Property Value() As Viewport
    Get
      Return msngValue
    End Get
    Set(ByVal Value As Viewport)
      msngValue = Value
    End Set
  End Property

  ''' <summary>
  ''' The base class is Object, not CancelEventArgs, so these args have no Cancel flag.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates a new ViewportEventArgs.
  ''' </summary>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal NewValue As Viewport)
    ' The viewport is stored without checking for Nothing.
    Me.New()
    Value = NewValue
  End Sub
End Class
