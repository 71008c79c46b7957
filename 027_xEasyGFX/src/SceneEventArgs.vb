Option Explicit On
Option Strict On

''' <summary>
''' Event args class for single instance events.
''' </summary>
''' <remarks></remarks>
Public Class SceneEventArgs
  ''' <summary>
  ''' New instance.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend msngValue As Scene

  Public Property Value() As Scene
    Get
      Return msngValue
    End Get
    Set(ByVal Value As Scene)
      msngValue = Value
    End Set
  End Property

  ''' <summary>
  ''' The base class is Object, so these args carry no Cancel flag.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates a new SceneEventArgs.
  ''' </summary>
  ''' <param name="NewValue"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal NewValue As Scene)
    ' The scene is stored without a Nothing check.
    Me.New()
    Value = NewValue
  End Sub
End Class
