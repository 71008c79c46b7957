''' <summary>
''' Plain holder for a mesh's name, stored in a public field.
''' </summary>
Public Class Mesh

    Public name As String
End Class
