''' <summary>
''' MeshDictionary is a string-keyed resource collection of IMesh. Its Add overload copies each key,
''' with its source and item, from another dictionary and ignores Nothing.
''' </summary>
Public Class MeshDictionary
    Inherits MelleNor.ResourceCollection(Of String, IMesh, String)

    '.:: PUBLIC METHODS ::.

    Public Overridable Overloads Sub Add(ByVal Meshes As MeshDictionary)

        If Meshes Is Nothing Then Return
        For Each key As String In Meshes.Keys
            MyBase.Add(Meshes.Source(key), key, Meshes.Item(key))
        Next

    End Sub

End Class
