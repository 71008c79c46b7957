Option Explicit On
Option Strict On

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Imports System.Collections.Generic

''' <summary>
''' Encapsulates a Viewport and Scissor Rectangle.
''' </summary>
''' <remarks></remarks>
Public Class Viewport

  ''' <summary>
  ''' The most major variable in this class.
  ''' </summary>
  ''' <remarks></remarks>
  Public Viewport As Microsoft.DirectX.Direct3D.Viewport

  ''' <summary>
  ''' The background color of this Viewport.
  ''' </summary>
  ''' <remarks></remarks>
  Public BackgroundColor As System.Drawing.Color = Drawing.Color.Black

  ''' <summary>
  ''' The name of this Viewport.  You can set this as much as you want
  ''' </summary>
  ''' <remarks></remarks>
  Friend mstrName As String

#Region " Public Properties "

  ''' <summary>
  ''' Sets the name of the Viewport.
  ''' </summary>
  ''' <remarks>This property should not be set during execution of source code, only
  ''' in the editor.</remarks>
  Public Property Name() As String
    Set(ByVal Value As String)

      ' The default Viewport cannot be renamed
      If mstrName = Viewports.DEFAULTVIEWPORT Then Exit Property

      ' Nothing and whitespace-only names are both rejected with ArgumentNullException before the
      ' list is touched.
      If Value Is Nothing Then
        Throw New ArgumentNullException("Value")
      End If

      If Value.Trim = String.Empty Then
        Throw New ArgumentNullException("Value")
      End If

      ' Make sure items is populated
      If Not Viewports.mobjViewports Is Nothing Then

        ' A name already used by another viewport is rejected before the list is touched
        If Viewports.mobjViewports.ContainsKey(Value) AndAlso Not Viewports.mobjViewports(Value) Is Me Then
          Throw New ArgumentException("A viewport with this name already exists.", "Value")
        End If

        ' Remove the item
        If Not mstrName Is Nothing Then
          ' The old entry is found by the old name only. A wrapper whose name was never set skips
          ' removal.
          If Viewports.mobjViewports.ContainsKey(mstrName) Then
            Viewports.mobjViewports.Remove(mstrName)
          End If
        End If

        ' Change the name
        mstrName = Value

        ' Add the item
        If Not Viewports.mobjViewports Is Nothing Then
          ' Setting Name also registers the viewport, so a wrapper not yet in the list is added
          ' here. Value is checked above, so Add does not throw after the old key has been
          ' removed.
          Viewports.mobjViewports.Add(mstrName, Me)
        End If

      Else
        mstrName = Value
      End If

    End Set
    Get
      Return (mstrName)
    End Get
  End Property

#End Region

#Region "  Constructors/Destructors "

  ''' <summary>
  ''' Creates a new Viewport.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New()

  End Sub

  ''' <summary>
  ''' Creates a new Viewport
  ''' </summary>
  ''' <param name="X"></param>
  ''' <param name="Y"></param>
  ''' <param name="Width"></param>
  ''' <param name="Height"></param>
  ''' <param name="MinZ"></param>
  ''' <param name="MaxZ"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal MinZ As Single, ByVal MaxZ As Single)
    ' Viewport is a structure field, so its members can be written without creating it first.
    Me.Viewport.X = X
    Me.Viewport.Y = Y
    Me.Viewport.Width = Width
    Me.Viewport.Height = Height
    Me.Viewport.MinZ = MinZ
    Me.Viewport.MaxZ = MaxZ
  End Sub

  ''' <summary>
  ''' Creates a new Viewport.
  ''' </summary>
  ''' <param name="X">The X coordinate of the viewport.</param>
  ''' <param name="Y">The Y coordinate of the viewport.</param>
  ''' <param name="Width">The width of the viewport</param>
  ''' <param name="Height">The height of the viewport</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer)
    Me.Viewport.X = X
    Me.Viewport.Y = Y
    Me.Viewport.Width = Width
    Me.Viewport.Height = Height
    ' The depth range defaults to the full 0 to 1 span.
    Me.Viewport.MinZ = 0.0F
    Me.Viewport.MaxZ = 1.0F
  End Sub


  ''' <summary>
  '''  Creates a new Viewport with the X and Y set to zero.
  ''' </summary>
  ''' <param name="Width"></param>
  ''' <param name="Height"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal Width As Integer, ByVal Height As Integer)
    Me.Viewport.X = 0
    Me.Viewport.Y = 0
    Me.Viewport.Width = Width
    Me.Viewport.Height = Height
    Me.Viewport.MinZ = 0.0F
    Me.Viewport.MaxZ = 1.0F

  End Sub

  ''' <summary>
  ''' Creates a Viewport based off another viewport.
  ''' </summary>
  ''' <param name="VP"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal VP As Microsoft.DirectX.Direct3D.Viewport)

    ' VP is copied by value, so later changes to the caller's structure do not reach this wrapper.
    ' mstrName stays Nothing until the viewport is added or named.
    Me.Viewport = VP

  End Sub

#End Region

End Class
