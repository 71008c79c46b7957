Imports System.Drawing

''' <summary>
''' The colours of a material as read from a material file. Apply hands them to a renderer's
''' material.
''' </summary>
Public Class MaterialParameters

    Protected Friend mobjDiffuse As Color = Color.White
    Protected Friend mobjAmbient As Color = Color.Gray

    Public Property Diffuse() As Color
        Get
            Return mobjDiffuse
        End Get
        Set(ByVal value As Color)
            mobjDiffuse = value
        End Set
    End Property

    Public Property Ambient() As Color
        Get
            Return mobjAmbient
        End Get
        Set(ByVal value As Color)
            mobjAmbient = value
        End Set
    End Property

    ''' <summary>
    ''' Sets these parameters on the renderer's material.
    ''' </summary>
    Public Overridable Sub Apply(ByVal Material As IMaterial)
        Material.Diffuse = mobjDiffuse
        Material.Ambient = mobjAmbient
    End Sub

End Class

''' <summary>
''' Material parameters with a texture file.
''' </summary>
Public Class MaterialTexturedParameters
    Inherits MaterialParameters

    Protected Friend mstrTexture As String = String.Empty

    Public Property Texture() As String
        Get
            Return mstrTexture
        End Get
        Set(ByVal value As String)
            mstrTexture = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the colours, and the texture where the material takes one.
    ''' </summary>
    Public Overrides Sub Apply(ByVal Material As IMaterial)
        MyBase.Apply(Material)
        If TypeOf Material Is IMaterialTextured Then DirectCast(Material, IMaterialTextured).Texture = mstrTexture
    End Sub

End Class
