Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Collections.Generic

''' <summary>
''' A named wrapper around a Direct3D font, registered in the Fonts dictionary. It owns D3DFont and
''' releases it on Dispose.
''' </summary>
Public NotInheritable Class Font
  Implements IDisposable

  ''' <summary>
  ''' Stores the string key for the font class libraries dictionary.
  ''' </summary>
  ''' <remarks></remarks>
  Friend mstrName As String

  ''' <summary>
  ''' D3D Font Object.
  ''' </summary>
  ''' <remarks></remarks>
  Public D3DFont As Microsoft.DirectX.Direct3D.Font

  ''' <summary>
  ''' Returns the key used in the font class libraries dictionary that is associated
  ''' with this instance.
  ''' </summary>
  ''' <value>
  ''' Sets the name of the of the Font object (used for the key in the 
  ''' class dictionary).  An exception will be thrown if the value is Nothing or
  ''' trims down to string.empty.
  ''' </value>
  ''' <returns>
  ''' The string reference used for the key in the classes dictionary that is
  ''' associated with this instance.
  ''' </returns>
  Public Property Name() As String
    Get
      Return mstrName
    End Get
    Set(ByVal Value As String)
      ' Nothing is tested before Trim so a null name raises ArgumentNullException instead of
      ' NullReferenceException.
      If Value Is Nothing Then
        Throw New ArgumentNullException("Value")
      End If
      If Value.Trim() = String.Empty Then
        Throw New ArgumentNullException("Value")
      End If
      ' Any entry under the old name is removed before the new key is added. A name already taken
      ' by another font throws before anything is changed.
      If Fonts.mobjFonts IsNot Nothing AndAlso Fonts.mobjFonts.ContainsKey(Value) AndAlso Fonts.mobjFonts(Value) IsNot Me Then
        Throw New ArgumentException("An item with the same key has already been added.", "Value")
      End If
      If Fonts.mobjFonts IsNot Nothing Then
        If mstrName IsNot Nothing Then
          If Fonts.mobjFonts.ContainsKey(mstrName) = True Then Fonts.mobjFonts.Remove(mstrName)
        End If
      End If
      mstrName = Value
      If Fonts.mobjFonts IsNot Nothing Then Fonts.mobjFonts.Add(mstrName, Me)
    End Set
  End Property

  Private disposed As Boolean = False
  ''' <summary>
  ''' D3DFont is disposed and cleared only on the first call. Graphics.DrawText returns False for a
  ''' font whose D3DFont is Nothing.
  ''' </summary>
  Private Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposed Then
      If disposing Then
        If D3DFont IsNot Nothing Then D3DFont.Dispose()
        D3DFont = Nothing
      End If
    End If
    ' Later calls find the flag set and do nothing.
    Me.disposed = True
  End Sub
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
End Class
