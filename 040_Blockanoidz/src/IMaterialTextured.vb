' Extends IMaterial with a texture held as a String, with a cancellable before-change event and a
' changed event reporting old and new values.
Option Strict On
Option Explicit On

Public Interface IMaterialTextured : Inherits IMaterial

#Region "  Events  "
  Event BeforeTextureChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
  Event TextureChanged(ByVal OldValue As String, ByVal NewValue As String)
#End Region
#Region "  Variables / Properties  "
  Property Texture() As String

#End Region

End Interface
