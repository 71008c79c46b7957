Imports Microsoft.DirectX.DirectInput

''' <summary>
''' Specialized List for collection keys.
''' </summary>
''' <remarks></remarks>
Public Class KeyList
    Inherits List(Of Key)

End Class
