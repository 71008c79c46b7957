' Names an effect by a string and keeps a dictionary of EffectHandles under integer keys; Dispose
' empties that dictionary and drops it, so Parameters returns Nothing afterwards.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class Material
    Inherits BaseMaterial

    Private mstrEffect As String
    Private mobjParameters As New Dictionary(Of Integer, EffectHandle)

    Public ReadOnly Property Parameters() As Dictionary(Of Integer, EffectHandle)
        Get
            Return mobjParameters
        End Get
    End Property

    Public Property Effect() As String
        Get
            Return Me.mstrEffect
        End Get

        Set(ByVal Value As String)
            Me.mstrEffect = Value
        End Set
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        Me.mobjParameters.Clear()
        Me.mobjParameters = Nothing
    End Sub
End Class
