' Adds read-only name, description, unique ID and frame rate to MelleNor.IRender.
Option Strict On
Option Explicit On

Public Interface IRenderer : Inherits MelleNor.IRender

  ReadOnly Property Name() As String
  ReadOnly Property Description() As String
  ReadOnly Property UniqueID() As String
  ReadOnly Property FPS() As Integer

End Interface
