Option Explicit On
Option Strict On

''' <summary>
''' GraphicsDrawing2D class.
''' </summary>
''' <remarks></remarks>
Public Class GraphicsDrawing2D
  Implements IDXToolsReference

  ''' <summary>
  ''' xEasyGFX reference.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Friend mobjDXToolsRef As xEasyGFX

#Region " IDXToolsReference "

  ''' <summary>
  ''' Only the implicit default constructor exists, so this returns Nothing until the Protected
  ''' Friend field is assigned.
  ''' </summary>
  Public ReadOnly Property DXToolsReference() As xEasyGFX Implements IDXToolsReference.DXToolsReference
    Get
      Return mobjDXToolsRef
    End Get
  End Property

#End Region
End Class
