''' <summary>
''' Declares a class that has no members, so it adds no behavior.
''' </summary>
Public Class OctTree

End Class
