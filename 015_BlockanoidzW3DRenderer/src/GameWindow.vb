' Declares the GameWindow class, which imports the Warp3D namespace but adds no members of its own
' here.
Option Explicit On

Imports Warp3D.Warp3D

Public Class GameWindow

End Class
