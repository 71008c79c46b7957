''' <summary>
''' Fixed-function render pass that keeps a texture file path and can reload its texture from that
''' file on a named graphics device.
''' </summary>
Public Class CustomFFRenderPass
    Inherits xMaterialSystem.FFRenderPass
    Public TextureFile As String

    Public Sub ReloadTexture(ByVal GraphicsDevice As String)
        ' If the file is missing, the current texture stays loaded and unchanged.
        If System.IO.File.Exists(Me.TextureFile) Then
            If Not Me.mobjTexture Is Nothing Then
                Me.mobjTexture.Dispose()
            End If
            ' The old texture is disposed before the new one is loaded.
            Me.mobjTexture = Nothing
            Me.mobjTexture = DXTools.Textures.LoadTexture(DXTools.Graphics.ReturnD3DDevice(GraphicsDevice), Me.TextureFile)
        End If
    End Sub
End Class
