' Holds one vertex shader and one pixel shader description. Both shader slots are Protected Friend
' fields, so code in the same assembly can also reach them without going through the properties.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class Pass
    Protected Friend mobjPS As Shader
    Protected Friend mobjVS As Shader

    ''' <summary>
    ''' Both slots start as empty Shader objects rather than Nothing, so a caller can fill in fields
    ''' straight away until a setter replaces them.
    ''' </summary>
    Public Sub New()
        mobjPS = New Shader
        mobjVS = New Shader
    End Sub

    Public Property VertexShader() As Shader
        Get
            Return mobjVS
        End Get
        Set(ByVal value As Shader)
            mobjVS = value
        End Set
    End Property
    Public Property PixelShader() As Shader
        Get
            Return mobjPS
        End Get
        Set(ByVal value As Shader)
            mobjPS = value
        End Set
    End Property
End Class
