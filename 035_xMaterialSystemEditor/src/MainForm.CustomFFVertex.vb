Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class MainForm
    ''' <summary>
    ''' Field order must match Format: position, normal, then eight 2D texture sets, because locked
    ''' vertex data uses this layout.
    ''' </summary>
    Private Structure CustomFFVertex
        Dim Position As Vector3
        Dim Normal As Vector3
        Dim Texture0 As Vector2
        Dim Texture1 As Vector2
        Dim Texture2 As Vector2
        Dim Texture3 As Vector2

        Dim Texture4 As Vector2
        Dim Texture5 As Vector2
        Dim Texture6 As Vector2
        Dim Texture7 As Vector2
        Public Shared Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture8

    End Structure

End Class
