''' <summary>
''' Fixes GenericDictionary's type arguments to String and BaseInput, and declares no members of its
''' own.
''' </summary>
Public Class DeviceDictionary
	Inherits CommonBaseTypes.GenericDictionary(Of String, BaseInput)
End Class
