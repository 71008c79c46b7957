' Declares a contract for getting and setting a Guid identifier through sender-and-args calls,
' with the Guid carried in a writable args field.
Imports IxdaTra.Interfaces.Tasks
Namespace Interfaces
    Public Interface IUniqueIdentifier
        Sub GetUniqueIdentifier(ByVal Sender As Object, ByVal e As UniqueIdentifierArgs)
        Sub SetUniqueIdentifier(ByVal Sender As Object, ByVal e As UniqueIdentifierArgs)

        Class UniqueIdentifierArgs
            Inherits EventArgs
            Public Identifier As Guid
        End Class

    End Interface
End Namespace
