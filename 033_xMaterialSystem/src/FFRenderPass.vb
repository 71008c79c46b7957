' Holds the settings of one fixed-function texture stage: colour and alpha operations with their
' arguments, a texture, a saved state block, a Direct3D material, and a texture repeat and offset.
' FFMaterial keeps these passes in a list. For pass index n, RebuildState copies the operations
' and arguments into Dev.TextureState(n). Apply then sets Dev.Material from D3DMaterial, builds
' the stage-n texture matrix from repeat and offset, and binds the texture to stage n. The
' attributes decide what a property grid shows: the vectors are hidden and edited through separate
' U and V singles.
Imports System.ComponentModel
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class FFRenderPass
    Implements IDisposable

#Region " Texture/State Stage Member Variables "
    ''' <summary>
    ''' Protected Friend so FFMaterial can copy most of these straight into the device; each
    ''' property below only reads or writes its field.
    ''' </summary>
    Protected Friend mintColorOperation As TextureOperation
    Protected Friend mintAlphaOperation As TextureOperation
    Protected Friend mintAlphaArgument0 As TextureArgument
    Protected Friend mintAlphaArgument1 As TextureArgument
    Protected Friend mintAlphaArgument2 As TextureArgument
    Protected Friend mintColorArgument0 As TextureArgument
    Protected Friend mintColorArgument1 As TextureArgument
    Protected Friend mintColorArgument2 As TextureArgument
    Protected Friend mintResultArgument As TextureArgument
    ''' <summary>
    ''' Apply binds this with Dev.SetTexture at the stage number equal to the pass's index in
    ''' FFMaterial's list; Nothing leaves that stage without a texture.
    ''' </summary>
    <Browsable(False)> Protected Friend mobjTexture As BaseTexture
    <Browsable(False)> Protected Friend mobjSaveState As StateBlock
    ''' <summary>
    ''' Apply assigns this whole value to Dev.Material, so changes made through the colour
    ''' properties reach the device only at the next Apply.
    ''' </summary>
    <Browsable(False)> Protected Friend D3DMaterial As Microsoft.DirectX.Direct3D.Material
    ''' <summary>
    ''' Apply scales texture coordinates by this; a new pass starts at (1,1), which maps the texture
    ''' once.
    ''' </summary>
    <Browsable(False)> Protected Friend mobjTextureRepeat As Vector2
    ''' <summary>
    ''' Apply translates coordinates by this after scaling by the repeat: with repeat (2,3) and
    ''' offset (0.5,0), a coordinate (0.25,0.5) scales to (0.5,1.5) and then shifts to (1.0,1.5). A
    ''' new pass leaves it at (0,0), no shift.
    ''' </summary>
    <Browsable(False)> Protected Friend mobjTextureOffset As Vector2
#End Region

#Region " Base Class Public Property Procedures "

    <Browsable(False)> _
    Public Property SaveState() As StateBlock
        Get
            Return Me.mobjSaveState
        End Get
        Set(ByVal Value As StateBlock)
            Me.mobjSaveState = Value
        End Set
    End Property

    <Category("Texture")> _
     <Browsable(False)> _
    Public Property Texture() As BaseTexture
        Get
            Return Me.mobjTexture
        End Get
        Set(ByVal Value As BaseTexture)
            Me.mobjTexture = Value
        End Set
    End Property

    ''' <summary>
    ''' The U and V properties let a grid edit one component at a time, and they write straight into
    ''' the field, so the stored vector itself changes.
    ''' </summary>
    <Category("Texture")> _
     <Browsable(True)> _
    Public Property TextureOffsettU() As Single
        Get
            Return mobjTextureOffset.X
        End Get
        Set(ByVal Value As Single)
            mobjTextureOffset.X = Value
        End Set
    End Property

    <Category("Texture")> _
    <Browsable(True)> _
    Public Property TextureOffsettV() As Single
        Get
            Return mobjTextureOffset.Y
        End Get
        Set(ByVal Value As Single)
            mobjTextureOffset.Y = Value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the grid; code sets both components at once here, in the same storage the U and
    ''' V properties change.
    ''' </summary>
    <Category("Texture")> _
    <Browsable(False)> _
    Public Property TextureOffsett() As Vector2
        Get
            Return Me.mobjTextureOffset
        End Get
        Set(ByVal Value As Vector2)
            Me.mobjTextureOffset = Value
        End Set
    End Property

    <Category("Texture")> _
    <Browsable(True)> _
    Public Property TextureRepeatU() As Single
        Get
            Return Me.mobjTextureRepeat.X
        End Get
        Set(ByVal Value As Single)
            Me.mobjTextureRepeat.X = Value
        End Set
    End Property

    <Category("Texture")> _
    <Browsable(True)> _
    Public Property TextureRepeatV() As Single
        Get
            Return Me.mobjTextureRepeat.Y
        End Get
        Set(ByVal Value As Single)
            Me.mobjTextureRepeat.Y = Value
        End Set
    End Property

    <Category("Texture")> _
    <Browsable(False)> _
    Public Property TextureRepeat() As Vector2
        Get
            Return Me.mobjTextureRepeat
        End Get
        Set(ByVal Value As Vector2)
            Me.mobjTextureRepeat = Value
        End Set
    End Property

    ''' <summary>
    ''' Each material property forwards to the matching member of D3DMaterial and keeps no field of
    ''' its own, so replacing D3DMaterial as a whole changes what all of them return.
    ''' </summary>
    <Category("Material")> _
     <Browsable(True)> _
    Public Property Diffuse() As System.Drawing.Color
        Get
            Return D3DMaterial.Diffuse
        End Get
        Set(ByVal Value As System.Drawing.Color)
            D3DMaterial.Diffuse = Value
        End Set
    End Property

    <Category("Material")> _
    <Browsable(True)> _
    Public Property Ambient() As System.Drawing.Color
        Get
            Return D3DMaterial.Ambient
        End Get
        Set(ByVal Value As System.Drawing.Color)
            D3DMaterial.Ambient = Value
        End Set
    End Property

    <Category("Material")> _
    <Browsable(True)> _
    Public Property Emissive() As System.Drawing.Color
        Get
            Return D3DMaterial.Emissive
        End Get
        Set(ByVal Value As System.Drawing.Color)
            D3DMaterial.Emissive = Value
        End Set
    End Property

    <Category("Material")> _
    <Browsable(True)> _
    Public Property Specular() As System.Drawing.Color
        Get
            Return D3DMaterial.Specular
        End Get
        Set(ByVal Value As System.Drawing.Color)
            D3DMaterial.Specular = Value
        End Set
    End Property

    ''' <summary>
    ''' The power of the specular highlight; larger values give a smaller, sharper spot.
    ''' </summary>
    <Category("Material")> _
    <Browsable(True)> _
    Public Property SpecularSharpness() As Single
        Get
            Return D3DMaterial.SpecularSharpness
        End Get
        Set(ByVal Value As Single)
            D3DMaterial.SpecularSharpness = Value
        End Set
    End Property

    ''' <summary>
    ''' RebuildState writes this to the stage's result register; the default, Current, passes the
    ''' stage's output on to the next stage.
    ''' </summary>
    <Browsable(True)> _
    Public Property ResultArgument() As TextureArgument
        Get
            Return Me.mintResultArgument
        End Get
        Set(ByVal Value As TextureArgument)
            Me.mintResultArgument = Value
        End Set
    End Property

    ''' <summary>
    ''' RebuildState copies all three colour arguments to the stage, but the operation decides which
    ''' count: Modulate uses Arguments 1 and 2, while Argument0 is read only by three-operand
    ''' operations.
    ''' </summary>
    <Category("Color")> _
     <Browsable(True)> _
    Public Property ColorArgument2() As TextureArgument
        Get
            Return Me.mintColorArgument2
        End Get
        Set(ByVal Value As TextureArgument)
            Me.mintColorArgument2 = Value
        End Set
    End Property

    <Category("Color")> _
     <Browsable(True)> _
    Public Property ColorArgument1() As TextureArgument
        Get
            Return Me.mintColorArgument1
        End Get
        Set(ByVal Value As TextureArgument)
            Me.mintColorArgument1 = Value
        End Set
    End Property

    <Category("Color")> _
     <Browsable(True)> _
    Public Property ColorArgument0() As TextureArgument
        Get
            Return Me.mintColorArgument0
        End Get
        Set(ByVal Value As TextureArgument)
            Me.mintColorArgument0 = Value
        End Set
    End Property

    <Category("Alpha")> _
     <Browsable(True)> _
    Public Property AlphaArgument2() As TextureArgument
        Get
            Return Me.mintAlphaArgument2
        End Get
        Set(ByVal Value As TextureArgument)
            Me.mintAlphaArgument2 = Value
        End Set
    End Property

    <Category("Alpha")> _
     <Browsable(True)> _
    Public Property AlphaArgument1() As TextureArgument
        Get
            Return Me.mintAlphaArgument1
        End Get
        Set(ByVal Value As TextureArgument)
            Me.mintAlphaArgument1 = Value
        End Set
    End Property

    <Category("Alpha")> _
     <Browsable(True)> _
    Public Property AlphaArgument0() As TextureArgument
        Get
            Return Me.mintAlphaArgument0
        End Get
        Set(ByVal Value As TextureArgument)
            Me.mintAlphaArgument0 = Value
        End Set
    End Property

    ''' <summary>
    ''' With the default SelectArg1, the stage alpha is just AlphaArgument1, the texture alpha, and
    ''' the other alpha arguments are ignored.
    ''' </summary>
    <Category("Alpha")> _
     <Browsable(True)> _
    Public Property AlphaOperation() As TextureOperation
        Get
            Return Me.mintAlphaOperation
        End Get
        Set(ByVal Value As TextureOperation)
            Me.mintAlphaOperation = Value
        End Set
    End Property

    ''' <summary>
    ''' RebuildState reads this through the property while reading the other states from their
    ''' fields; both give the same value, because the property only returns its field.
    ''' </summary>
    <Category("Color")> _
     <Browsable(True)> _
    Public Property ColorOperation() As TextureOperation
        Get
            Return Me.mintColorOperation
        End Get
        Set(ByVal Value As TextureOperation)
            Me.mintColorOperation = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' A new pass maps its texture once and starts with the stage states Direct3D itself starts
    ''' with: colour = texture x current, alpha = texture alpha.
    ''' </summary>
    Public Sub New()
        mobjTextureRepeat = New Vector2(1, 1)
        mintColorOperation = TextureOperation.Modulate
        mintColorArgument1 = TextureArgument.TextureColor
        mintColorArgument2 = TextureArgument.Current
        mintAlphaOperation = TextureOperation.SelectArg1
        mintAlphaArgument1 = TextureArgument.TextureColor
        mintAlphaArgument2 = TextureArgument.Current
        ' Argument0 and the result also start at Current; the default operations then ignore
        ' Argument0.
        mintColorArgument0 = TextureArgument.Current
        mintAlphaArgument0 = TextureArgument.Current
        mintResultArgument = TextureArgument.Current
    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' Set even when Dispose runs again, so the cleanup block runs only on the first managed call.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The cleanup only drops these references; it does not dispose the texture or
                ' state block objects themselves, so whoever created them must release them.
                Texture = Nothing
                SaveState = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
