Option Explicit On
Option Strict On

''' <summary>
''' GraphicsDevice class.
''' </summary>
''' <remarks></remarks>
Public Class GraphicsDevice
  Implements IDXToolsReference

  ''' <summary>
  ''' The current viewport.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend mobjViewport As Viewport

  ''' <summary>
  ''' Listeners of BeforeViewportChange get args whose Cancel they can set. AfterViewportChange
  ''' args have no Cancel.
  ''' </summary>
  Public Event BeforeViewportChange(ByVal sender As Object, ByVal e As ViewportChangeEventArgs)
  Public Event AfterViewportChange(ByVal sender As Object, ByVal e As ViewportEventArgs)

  ''' <summary>
  ''' The current viewport.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property Viewport() As Viewport
    Get
      Return mobjViewport
    End Get
    Set(ByVal Value As Viewport)
      ' The value is stored as given, Nothing included.
      mobjViewport = Value
    End Set
  End Property

  ''' <summary>
  ''' xEasyGFX reference.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend mobjDXToolsRef As xEasyGFX

  Public Sub New(ByVal DXTRef As xEasyGFX)
    MyBase.New()
    ' The reference is kept without a Nothing check, and DXToolsReference returns it.
    mobjDXToolsRef = DXTRef
  End Sub

#Region " IDXToolsReference "

  Public ReadOnly Property DXToolsReference() As xEasyGFX Implements IDXToolsReference.DXToolsReference
    Get
      Return mobjDXToolsRef
    End Get
  End Property

#End Region
End Class 
