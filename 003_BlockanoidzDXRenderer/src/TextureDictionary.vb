Imports Microsoft.DirectX.Direct3D

''' <summary>
''' The textures the renderer has loaded, keyed by file name, whatever its case. Dispose disposes
''' them; a texture that failed to load is kept as Nothing so it is not asked for again.
''' </summary>
Public Class TextureDictionary
    Inherits System.Collections.Generic.Dictionary(Of String, BaseTexture)
    Implements IDisposable

    Public Sub New()
        MyBase.New(StringComparer.OrdinalIgnoreCase)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each T As BaseTexture In Me.Values
            If T IsNot Nothing Then T.Dispose()
        Next
        Me.Clear()
    End Sub

End Class
