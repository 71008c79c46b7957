''' <summary>
''' Binds xCoreEngine.VaribleList to String and adds no members, so all behaviour is inherited.
''' </summary>
Public Class VaribleCollection
    Inherits xCoreEngine.VaribleList(Of String)

End Class
