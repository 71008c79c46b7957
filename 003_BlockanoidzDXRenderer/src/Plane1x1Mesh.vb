''' <summary>
''' Builds a mesh from bytes embedded in resources rather than from a file on disk. The constructor
''' copies the bytes into a memory stream, rewinds it and passes it to LoadMesh with the renderer's
''' vertex format and dynamic, managed flags. On failure it logs and throws LoadMeshException, using
''' Filename in the message.
''' </summary>
Public Class Plane1x1Mesh
    Inherits Blockanoidz.Mesh

    Public Overrides Property Filename() As String
        Get
            ' The resource name is wrapped in markers.
            Return ">>>" & My.Resources.RES_Plane1x1 & "<<<"
        End Get
        Set(ByVal value As String)
            mstrFilename = Filename
        End Set
    End Property


#Region " Mesh newly Generated "
    Public Sub New(ByVal Device As String, ByVal ID As String)

        Dim objDataStream As IO.MemoryStream = New IO.MemoryStream
        Dim Data As Byte() = My.Resources.Plane1x1
        objDataStream.Write(Data, 0, Data.Length)
        ' Write leaves the position at the end, so without rewinding the loader would read no
        ' data.
        objDataStream.Seek(0, IO.SeekOrigin.Begin)
        If Not DXTools.GeoHelpers.LoadMesh(Device, ID, objDataStream, DXRenderer.ZiderVertex.Format, Microsoft.DirectX.Direct3D.MeshFlags.Dynamic Or Microsoft.DirectX.Direct3D.MeshFlags.Managed) Then
            ' The stream is disposed on both the failure and success paths.
            objDataStream.Dispose()
            Dim strMessage As String = My.Resources.MeshDidNotLoad & Space(1)
            ' The placeholder in the resource text is replaced with the marked filename.
            strMessage &= My.Resources.FilenameWas.Replace(My.Resources.StringReplacer, Me.Filename)
            Dim objException As New LoadMeshException(strMessage)
            My.Application.Log.WriteException(objException)
            Throw objException
        End If
        objDataStream.Dispose()
        objDataStream = Nothing
    End Sub
#End Region

End Class
