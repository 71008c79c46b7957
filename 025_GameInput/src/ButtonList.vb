''' <summary>
''' Holds a list of integers, adding no members to the inherited List(Of Integer).
''' </summary>
Public Class ButtonList
	Inherits System.Collections.Generic.List(Of Integer)
End Class
