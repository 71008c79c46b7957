' Carries the material, effect and technique handle for one render pass, and inherits Cancel from
' CancelEventArgs so a handler can flag the pass as cancelled. The constructors chain into one
' another, so every overload sets Cancel through the base constructor before any field is stored.
' The properties stay writable after construction.
Imports System
Imports System.ComponentModel
Imports Microsoft.DirectX.Direct3D

Public Class RenderPassEventArgs
    Inherits CancelEventArgs

    Private mobjMaterial As Material
    Private mobjEffect As Effect
    Private mobjTechnique As EffectHandle

    Public Property Material() As Material
        Get
            Return mobjMaterial
        End Get
        Set(ByVal Value As Material)
            mobjMaterial = Value
        End Set
    End Property
    Public Property Effect() As Effect
        Get
            Return mobjEffect
        End Get
        Set(ByVal Value As Effect)
            mobjEffect = Value
        End Set
    End Property
    Public Property Technique() As EffectHandle
        Get
            Return mobjTechnique
        End Get
        Set(ByVal Value As EffectHandle)
            mobjTechnique = Value
        End Set
    End Property

    ''' <summary>
    ''' Both the Material-less overloads leave the material, effect and technique as Nothing until
    ''' their properties are set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal Cancel As Boolean)
        MyBase.New(Cancel)
    End Sub
    ''' <summary>
    ''' Chains with Cancel set to False, so events built this way start out not cancelled.
    ''' </summary>
    Public Sub New(ByVal Mat As Material, ByVal FX As Effect, ByVal Technique As EffectHandle)
        Me.New(False, Mat, FX, Technique)
    End Sub
    Public Sub New(ByVal Cancel As Boolean, ByVal Mat As Material, ByVal FX As Effect, ByVal Technique As EffectHandle)
        ' Calling Me.New(Cancel) here runs the base constructor first, so Cancel is already in
        ' place when the three fields are assigned below.
        Me.New(Cancel)
        mobjMaterial = Mat
        mobjEffect = FX
        mobjTechnique = Technique
    End Sub

End Class
