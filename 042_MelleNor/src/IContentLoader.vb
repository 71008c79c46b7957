''' <summary>
''' Declares loading of texture and mesh files by filename, each returning a Guid.
''' </summary>
Public Interface IContentLoader

    Function LoadTexture(ByVal Filename As String) As Guid

    Function LoadMesh(ByVal Filename As String) As Guid

End Interface
