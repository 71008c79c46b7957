''' <summary>
''' Binds CommonBaseTypes.GenericCollection to UserAction items and adds no members, so all
''' behaviour is inherited.
''' </summary>
Public Class UserActionCollection
    Inherits CommonBaseTypes.GenericCollection(Of UserAction)

End Class
