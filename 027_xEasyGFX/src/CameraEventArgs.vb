Option Strict On
Option Explicit On

''' <summary>
''' Event args class for single instance events.
''' </summary>
''' <remarks></remarks>
Public Class CameraEventArgs
  ''' <summary>
  ''' New instance.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngValue As Camera

  Public Property Value() As Camera
    Get
      Return msngValue
    End Get
    Set(ByVal Value As Camera)
      msngValue = Value
    End Set
  End Property

  ''' <summary>
  ''' This derives from Object, not CancelEventArgs, so these args carry no Cancel flag.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates a new CameraEventArgs.
  ''' </summary>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal NewValue As Camera)
    ' The camera is stored without a Nothing check.
    Me.New()
    Value = NewValue
  End Sub
End Class
