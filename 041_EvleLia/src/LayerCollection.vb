''' <summary>
''' The layers of a map, in drawing order. Clear disposes them when CallDisposeOnItems is set.
''' </summary>
Public Class LayerCollection
	Inherits CommonBaseTypes.GenericCollection(Of Layer)

End Class
