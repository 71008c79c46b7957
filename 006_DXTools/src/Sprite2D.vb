Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Imports System.Drawing


''' <summary>
''' Describes the properties needed  to draw a textured quad on the screen.
''' </summary>
''' <remarks></remarks>
Public Structure Sprite2D

#Region " Implementation "

  ''' <summary>
  ''' Used as the screen cooridates to draw the final quad.
  ''' </summary>
  ''' <remarks></remarks>
  Public X, Y As Single

  ''' <summary>
  ''' Used to shift the center of rotation/scale in UV space.
  ''' </summary>
  ''' <remarks></remarks>
  Public CenterX, CenterY As Single

  ''' <summary>
  ''' Rotation in degrees to cause the first pass of rotating the quad in screen space.
  ''' </summary>
  ''' <remarks></remarks>
  Public Rotation As Single

  ''' <summary>
  ''' Signfies the scaling of being able to show a texture stretched across a surface.
  ''' </summary>
  ''' <remarks></remarks>
  Public ScaleX, ScaleY As Single

  ''' <summary>
  ''' Shows the cut out part of the texture to display.
  ''' </summary>
  ''' <remarks></remarks>
  Public Rectangle As Rectangle

  ''' <summary>
  ''' The name of the texture that will be rendered.
  ''' </summary>
  ''' <remarks></remarks>
  Public Texture As String

  ''' <summary>
  ''' The color of the quad.
  ''' </summary>
  ''' <remarks></remarks>
  Public Color As Color

#End Region

End Structure
