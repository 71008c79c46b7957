''' <summary>
''' Declares an empty class with no members; it inherits only from Object.
''' </summary>
Public Class StaticEnvironmentBrush

End Class
