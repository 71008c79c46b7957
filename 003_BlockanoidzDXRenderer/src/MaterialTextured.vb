''' <summary>
''' Extends Material with a texture that reaches rendering by one of two routes. When shaders are in
''' use, assigning TextureReference writes the texture into an effect parameter. When they are not,
''' the BeginPass handler binds it to device stage 0. Texture holds only a string with its own
''' cancelable events, and nothing here loads it. Every change event is raised inside a Try that
''' discards handler exceptions.
''' </summary>
Public Class MaterialTextured
    Inherits Material
    Implements Blockanoidz.IMaterialTextured

    Public Sub New(ByVal Device As Microsoft.DirectX.Direct3D.Device)
        MyBase.new(Device)
        ' The effect parameter handle is built from a resource string, and the TextureReference
        ' setter uses it whenever shaders are enabled.
        mobjTextureHandle = Microsoft.DirectX.Direct3D.EffectHandle.FromString(My.Resources.FX_BaseTexture)
    End Sub
    Public Sub New(ByVal Device As Microsoft.DirectX.Direct3D.Device, ByVal UseShaders As Boolean)
        MyBase.new(Device, UseShaders)
        mobjTextureHandle = Microsoft.DirectX.Direct3D.EffectHandle.FromString(My.Resources.FX_BaseTexture)
    End Sub

#Region " Dispose "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Repeated Dispose calls return here and do not run the base dispose again. The texture
        ' and handle are only dereferenced, not disposed.
        If Me.disposedValue Then Return
        MyBase.Dispose(disposing)
        Me.mobjTexture = Nothing
        Me.mobjTextureHandle = Nothing
    End Sub

#End Region

#Region " Shader Properties "
    Event BeforeTextureReferenceChange(ByRef Cancel As Boolean, ByVal OldValue As Microsoft.DirectX.Direct3D.BaseTexture, ByVal NewValue As Microsoft.DirectX.Direct3D.BaseTexture)
    Event TextureReferenceChanged(ByVal OldValue As Microsoft.DirectX.Direct3D.BaseTexture, ByVal NewValue As Microsoft.DirectX.Direct3D.BaseTexture)

    Protected Friend mobjTexture As Microsoft.DirectX.Direct3D.BaseTexture
    Protected Friend mobjTextureHandle As Microsoft.DirectX.Direct3D.EffectHandle
    Public Property TextureReference() As Microsoft.DirectX.Direct3D.BaseTexture
        Get
            Return Me.mobjTexture
        End Get
        Set(ByVal Value As Microsoft.DirectX.Direct3D.BaseTexture)
            ' Only this setter rejects use after disposal; the Texture string setter has no such
            ' check.
            If Me.disposedValue Then Throw New System.ObjectDisposedException(Me.GetType.Name)
            Dim objOldValue As Microsoft.DirectX.Direct3D.BaseTexture
            Dim blnCancel As Boolean = False
            Try
                ' A handler cancels by setting the ByRef flag. If a handler throws, the exception
                ' is swallowed and the flag keeps whatever value it had when the exception
                ' happened.
                RaiseEvent BeforeTextureReferenceChange(blnCancel, mobjTexture, Value)
            Catch
            End Try
            If blnCancel Then Return

            objOldValue = mobjTexture
            mobjTexture = Value

            ' Without shaders the field alone is updated, and the BeginPass handler applies it on
            ' the next pass.
            If Me.mblnUseShaders Then
                Me.mobjEffect.SetValue(Me.mobjTextureHandle, Value)
            End If
            Try
                RaiseEvent TextureReferenceChanged(objOldValue, Me.mobjTexture)
            Catch
            End Try
        End Set
    End Property

    Event BeforeTextureChange(ByRef Cancel As Boolean, ByVal OldValue As String, ByVal NewValue As String) Implements Blockanoidz.IMaterialTextured.BeforeTextureChange
    Event TextureChanged(ByVal OldValue As String, ByVal NewValue As String) Implements Blockanoidz.IMaterialTextured.TextureChanged

    Protected Friend mstrTextureFile As String
    Public Property Texture() As String Implements Blockanoidz.IMaterialTextured.Texture
        Get
            Return mstrTextureFile
        End Get
        Set(ByVal value As String)
            ' Storing a new value only replaces the string and raises events; no texture is loaded
            ' or changed.
            Dim blnCancel As Boolean = False
            Try
                RaiseEvent BeforeTextureChange(blnCancel, Me.mstrTextureFile, value)
            Catch
            End Try
            If blnCancel Then Return

            Dim strOldValue As String = Me.mstrTextureFile
            Me.mstrTextureFile = value
            Try
                RaiseEvent TextureChanged(strOldValue, Me.mstrTextureFile)
            Catch
            End Try
        End Set
    End Property
#End Region

#Region " BeginPass - Texture Load "

    Private Sub MaterialTextured_BeginPass(ByRef Cancel As Boolean, ByRef Skip As Boolean, ByVal PassIndex As Integer, ByVal PassCount As Integer) Handles Me.BeginPass
        If Not Me.mblnUseShaders Then
            ' The texture is rebound on each pass, so a null reference clears stage 0 for that
            ' pass.
            Me.mobjDevice.SetTexture(0, Me.mobjTexture)
        End If
    End Sub

#End Region

End Class
