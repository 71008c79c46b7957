' Describes a mesh by two strings, a material and a file name, each with a cancellable
' before-change event and a changed event carrying old and new values.
Option Strict On
Option Explicit On

Public Interface IMesh

#Region "  Events  "
  Event BeforeMaterialChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
  Event MaterialChanged(ByVal OldValue As String, ByVal NewValue As String)

  Event BeforeFilenameChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String)
  Event FilenameChanged(ByVal OldValue As String, ByVal NewValue As String)
#End Region
#Region "  Variables / Properties  "
  Property Material() As String
  Property Filename() As String

#End Region

End Interface
