''' <summary>
''' MaterialParametersDictionary is a string-keyed resource collection of material parameters. Its
''' Add overload copies each key, with its source and item, from another dictionary and ignores
''' Nothing.
''' </summary>
Public Class MaterialParametersDictionary
    Inherits MelleNor.ResourceCollection(Of String, MaterialParameters, String)

    '.:: PUBLIC METHODS ::.

    Public Overridable Overloads Sub Add(ByVal Materials As MaterialParametersDictionary)

        If Materials Is Nothing Then Return
        For Each key As String In Materials.Keys
            MyBase.Add(Materials.Source(key), key, Materials.Item(key))
        Next

    End Sub

End Class
