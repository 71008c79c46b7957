' Draws a mesh with color settings applied in one of two modes: through an effect compiled from
' embedded shader bytes, or through a fixed-function Direct3D material. The constructors store the
' device and call Recreate. In shader mode Recreate builds the effect, and in both modes it pushes
' the default diffuse and ambient colors through the property setters. Each color setter writes
' either to an effect parameter or to mobjD3DMaterial, depending on mblnUseShaders. Render draws
' subset 0 of a mesh and raises before/after-render and per-pass events, which handlers can use to
' cancel or skip; in fixed-function mode it hands off to RenderFF. Dispose releases the effect and
' sets the flag that the setters, Render and Recreate check.
Imports Blockanoidz_DXRenderer.DXTools
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Material
''' </summary>
Public MustInherit Class Material : Implements Blockanoidz.IMaterial, IDisposable

    Public Event BeforeDeviceChange(ByRef Cancel As Boolean, ByVal OldValue As Microsoft.DirectX.Direct3D.Device, ByVal NewValue As Microsoft.DirectX.Direct3D.Device)
    Public Event DeviceChanged(ByVal OldValue As Microsoft.DirectX.Direct3D.Device, ByVal NewValue As Microsoft.DirectX.Direct3D.Device)
    ''' <summary>
    ''' Only the stored reference changes here; the effect built by Recreate is not rebuilt for the
    ''' new device.
    ''' </summary>
    Public Property Device() As Microsoft.DirectX.Direct3D.Device
        Get
            Return mobjDevice
        End Get
        Set(ByVal Value As Microsoft.DirectX.Direct3D.Device)
            If Me.disposedValue Then Throw New ObjectDisposedException(Me.GetType().Name)
            ' Assigning the same device again returns early and raises no events.
            If Value Is mobjDevice Then Return
            Dim blnCancel As Boolean = False
            ' Exceptions thrown by handlers are swallowed, so a failing listener cannot block the
            ' change; only setting Cancel to True can.
            Try
                RaiseEvent BeforeDeviceChange(blnCancel, mobjDevice, Value)
            Catch
            End Try
            If blnCancel Then Return
            ' The old device is kept before overwriting so DeviceChanged can report both values.
            Dim _OldValue As Microsoft.DirectX.Direct3D.Device = mobjDevice
            mobjDevice = Value
            Try
                RaiseEvent DeviceChanged(_OldValue, Value)
            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Created only by Recreate in shader mode; it stays Nothing when shaders are off, and the
    ''' setters and Render only touch it when mblnUseShaders is True.
    ''' </summary>
    Protected Friend mobjEffect As Effect
    Protected Friend mobjDiffuse As ColorValue
    Protected Friend mobjAmbient As ColorValue
    ''' <summary>
    ''' These handles name effect parameters and the technique by resource strings; they are
    ''' resolved against whatever effect Recreate loads.
    ''' </summary>
    Protected Friend mobjDiffuseHandle As EffectHandle = EffectHandle.FromString(My.Resources.FX_DiffuseColor)
    Protected Friend mobjAmbientHandle As EffectHandle = EffectHandle.FromString(My.Resources.FX_AmbientColor)
    Protected Friend mobjTechnique As EffectHandle = EffectHandle.FromString(My.Resources.FX_StandardTextured)
    Protected Friend mobjWorldViewProjection As EffectHandle = EffectHandle.FromString(My.Resources.FX_WVP)

    Public Event BeforeRender As Blockanoidz.IMaterial.BeforeRenderEventHandler Implements Blockanoidz.IMaterial.BeforeRender
    Public Event AfterRender As Blockanoidz.IMaterial.AfterRenderEventHandler Implements Blockanoidz.IMaterial.AfterRender
    Public Event BeginPass As Blockanoidz.IMaterial.BeginPassEventHandler Implements Blockanoidz.IMaterial.BeginPass
    Public Event EndPass As Blockanoidz.IMaterial.EndPassEventHandler Implements Blockanoidz.IMaterial.EndPass
    ''' <summary>
    ''' With TryCatch True, handler exceptions are discarded; with False, they propagate to the
    ''' caller of Render. Cancel is ByRef so a handler's choice reaches the caller.
    ''' </summary>
    Protected Friend Sub RaiseBeforeRender(ByVal TryCatch As Boolean, ByRef Cancel As Boolean)
        If TryCatch Then
            Try
                RaiseEvent BeforeRender(Cancel)
            Catch
            End Try
        Else
            RaiseEvent BeforeRender(Cancel)
        End If
    End Sub

    Protected Friend Sub RaiseAfterRender(ByVal TryCatch As Boolean)
        If TryCatch Then
            Try
                RaiseEvent AfterRender()
            Catch
            End Try
        Else
            RaiseEvent AfterRender()
        End If
    End Sub
    ''' <summary>
    ''' Skip lets a handler suppress drawing for one pass while the loop continues; Cancel ends the
    ''' pass loop.
    ''' </summary>
    Protected Friend Sub RaiseBeginPass( _
            ByVal TryCatch As Boolean, _
            ByRef Cancel As Boolean, _
            ByRef Skip As Boolean, _
            ByVal PassIndex As Integer, _
            ByVal PassCount As Integer)
        If TryCatch Then
            Try
                RaiseEvent BeginPass(Cancel, Skip, PassIndex, PassCount)
            Catch
            End Try
        Else
            RaiseEvent BeginPass(Cancel, Skip, PassIndex, PassCount)
        End If
    End Sub
    Protected Friend Sub RaiseEndPass(ByVal TryCatch As Boolean)
        If TryCatch Then
            Try
                RaiseEvent EndPass()
            Catch
            End Try
        Else
            RaiseEvent EndPass()
        End If
    End Sub
    ''' <summary>
    ''' The parameterless overloads always use TryCatch True, so Render never sees handler
    ''' exceptions.
    ''' </summary>
    Protected Friend Sub RaiseAfterRender()
        RaiseAfterRender(True)
    End Sub
    Protected Friend Sub RaiseBeforeRender(ByRef Cancel As Boolean)
        RaiseBeforeRender(True, Cancel)
    End Sub
    Protected Friend Sub RaiseBeginPass( _
            ByRef Cancel As Boolean, _
            ByRef Skip As Boolean, _
            ByVal PassIndex As Integer, _
            ByVal PassCount As Integer)
        RaiseBeginPass(True, Cancel, Skip, PassIndex, PassCount)
    End Sub
    Protected Friend Sub RaiseEndPass()
        RaiseEndPass(True)
    End Sub

    Public Event AmbientChanged(ByVal OldValue As System.Drawing.Color, ByVal NewValue As System.Drawing.Color) Implements Blockanoidz.IMaterial.AmbientChanged
    Public Event BeforeAmbientChange(ByRef Cancel As Boolean, ByVal OldValue As System.Drawing.Color, ByVal NewValue As System.Drawing.Color) Implements Blockanoidz.IMaterial.BeforeAmbientChange
    Public Event BeforeDiffuseChange(ByRef Cancel As Boolean, ByVal OldValue As System.Drawing.Color, ByVal NewValue As System.Drawing.Color) Implements Blockanoidz.IMaterial.BeforeDiffuseChange
    Public Event DiffuseChanged(ByVal OldValue As System.Drawing.Color, ByVal NewValue As System.Drawing.Color) Implements Blockanoidz.IMaterial.DiffuseChanged
    Public Shadows Property Ambient() As System.Drawing.Color Implements Blockanoidz.IMaterial.Ambient
        Get
            ' The color is rebuilt from the stored ColorValue through its ARGB value, so the
            ' getter returns what was stored, not the Color object originally passed in.
            Ambient = System.Drawing.Color.FromArgb(mobjAmbient.ToArgb)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If Me.disposedValue Then Throw New ObjectDisposedException(Me.GetType().Name)

            Dim _OldValue As System.Drawing.Color = System.Drawing.Color.FromArgb(mobjAmbient.ToArgb)

            Dim blnCancel As Boolean = False
            Try
                RaiseEvent BeforeAmbientChange(blnCancel, _OldValue, Value)
            Catch
            End Try

            If blnCancel Then Return

            ' The value is stored in both modes, so the getter works either way; only the
            ' destination of the write differs.
            mobjAmbient = ColorValue.FromColor(Value)
            If mblnUseShaders Then
                mobjEffect.SetValue(mobjAmbientHandle, mobjAmbient)
            Else
                ' In fixed-function mode the color reaches the device only when RenderFF assigns
                ' mobjD3DMaterial to it.
                mobjD3DMaterial.Ambient = Value
            End If
            Try
                RaiseEvent AmbientChanged(_OldValue, Value)
            Catch
            End Try
        End Set
    End Property

    Public Shadows Property Diffuse() As System.Drawing.Color Implements Blockanoidz.IMaterial.Diffuse
        Get
            Diffuse = System.Drawing.Color.FromArgb(mobjDiffuse.ToArgb)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If Me.disposedValue Then Throw New ObjectDisposedException(Me.GetType().Name)
            ' Store old value
            Dim _OldValue As System.Drawing.Color = System.Drawing.Color.FromArgb(mobjDiffuse.ToArgb)
            ' Raise BeforeDiffuseChange event and if it sets Cancel then cancel
            Dim blnCancel As Boolean = False
            Try
                RaiseEvent BeforeDiffuseChange(blnCancel, _OldValue, Value)
            Catch
            End Try
            If blnCancel Then Return
            ' Change the value
            mobjDiffuse = ColorValue.FromColor(Value)
            If mblnUseShaders Then
                ' Requires mobjEffect to exist, which is why Recreate builds the effect before it
                ' sets the default colors.
                mobjEffect.SetValue(mobjDiffuseHandle, mobjDiffuse)
            Else
                mobjD3DMaterial.Diffuse = Value
            End If
            Try
                RaiseEvent DiffuseChanged(_OldValue, Value)
            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' If the name is not found, an ArgumentOutOfRangeException is written to the application log
    ''' rather than thrown, and nothing is drawn.
    ''' </summary>
    Public Overloads Overridable Sub Render(ByVal Mesh As String)
        Dim objMesh As DXTools.Mesh = DXTools.Meshes.ReturnMesh(Mesh)
        If objMesh Is Nothing Then
            Dim objEx As New ArgumentOutOfRangeException("Mesh")
            My.Application.Log.WriteException(objEx, TraceEventType.Error, My.Resources.CouldNotRetrieveMesh)
        Else
            Render(objMesh.Mesh)
        End If
    End Sub
    Public Overloads Overridable Sub Render(ByVal Mesh As Microsoft.DirectX.Direct3D.BaseMesh)
        If Me.disposedValue Then Throw New ObjectDisposedException(Me.GetType().Name)
        ' A Nothing mesh returns before any event is raised.
        If Mesh Is Nothing Then Return
        Dim blnCancel As Boolean = False
        ' Fixed-function mode hands off before BeforeRender is raised here, because RenderFF
        ' raises its own events.
        If mblnUseShaders = False Then RenderFF(Mesh) : Return
        RaiseBeforeRender(blnCancel)
        If blnCancel Then Return
        Dim objTransforms As Transforms = mobjDevice.Transform
        ' The product World*View*Projection uses Direct3D's row-vector order, so the world
        ' transform is applied first; it is read from the device on every draw.
        mobjEffect.SetValue(mobjWorldViewProjection, objTransforms.World * objTransforms.View * objTransforms.Projection)
        objTransforms = Nothing
        Dim intPasses As Integer = 0
        ' Begin returns the pass count. For example, 2 passes gives intPass 0 then 1, and
        ' BeginPass reports (0, 2) and then (1, 2).
        intPasses = mobjEffect.Begin(FX.None)
        For intPass As Integer = 0 To (intPasses - 1)
            Dim blnBPCancel As Boolean = False
            Dim blnSkip As Boolean = False
            RaiseBeginPass(blnBPCancel, blnSkip, intPass, intPasses)
            ' Cancelling skips EndPass for that pass, but mobjEffect.End and AfterRender still
            ' run, so Begin and End stay paired.
            If blnBPCancel Then Exit For
            If Not blnSkip Then
                mobjEffect.BeginPass(intPass)
                Mesh.DrawSubset(0)
                mobjEffect.EndPass()
            End If
            ' Raised for skipped passes as well, so BeginPass and EndPass events always pair up
            ' unless the loop is cancelled.
            RaiseEndPass()
        Next
        mobjEffect.End()
        RaiseAfterRender()
    End Sub
    Public Overridable Sub RenderFF(ByVal Mesh As Microsoft.DirectX.Direct3D.BaseMesh)
        Dim blnCancel As Boolean = False
        RaiseBeforeRender(blnCancel)
        If blnCancel Then Return
        ' Reported as pass 0 of 1. Skip is passed as a literal, so a handler setting it has no
        ' effect here. Cancelling at this point returns without EndPass or AfterRender.
        RaiseBeginPass(blnCancel, False, 0, 1)
        If blnCancel Then Return
        ' The material is assigned on every draw, so color changes made through the setters take
        ' effect on the next render.
        mobjDevice.Material = mobjD3DMaterial
        Mesh.DrawSubset(0)
        RaiseEndPass()
        RaiseAfterRender()
    End Sub
    Public Overridable Sub Recreate()
        If Me.disposedValue Then Throw New ObjectDisposedException(Me.GetType().Name)
        If mblnUseShaders Then
            ' The embedded effect bytes are copied into a memory stream and rewound to position 0
            ' so Effect.FromStream reads from the start.
            Dim objDataStream As New IO.MemoryStream
            Dim bytTemp() As Byte = My.Resources.StandardTextured
            objDataStream.Write(bytTemp, 0, bytTemp.Length)
            objDataStream.Seek(0, IO.SeekOrigin.Begin)
            Dim intFlags As ShaderFlags
            ' When the hardware device on adapter 0 lacks shader support, both shader stages are
            ' forced to software.
            If DXTools.General.SupportsShaders(DeviceType.Hardware, 0) = False Then
                intFlags = ShaderFlags.ForceVertexShaderSoftwareNoOptimizations Or ShaderFlags.ForcePixelShaderSoftwareNoOptimizations
            Else
                intFlags = ShaderFlags.None
            End If
            ' The previous effect is disposed before it is replaced, so repeated calls do not keep
            ' old effects alive.
            If Not Me.mobjEffect Is Nothing Then Me.mobjEffect.Dispose()
            Me.mobjEffect = Nothing
            Me.mobjEffect = Effect.FromStream(mobjDevice, objDataStream, Nothing, Nothing, intFlags, Nothing)
            objDataStream.Dispose()
            objDataStream = Nothing
            ' The technique must be set on the newly created effect; the handle was resolved only
            ' by name.
            mobjEffect.Technique = mobjTechnique
        End If
        ' Defaults go through the property setters, so Before/Changed events fire and a handler
        ' can cancel them, leaving the previous stored colors in place.
        Me.Diffuse = My.Settings.DefaultDiffuseColor
        Me.Ambient = My.Settings.DefaultAmbientColor
    End Sub
    Public Sub New(ByVal Device As Microsoft.DirectX.Direct3D.Device)
        MyBase.New()
        mobjDevice = Device
        ' mblnUseShaders keeps its initializer value True here, so this constructor always loads
        ' the effect.
        Recreate()
    End Sub
    Public Sub New(ByVal Device As Microsoft.DirectX.Direct3D.Device, ByVal UseShaders As Boolean)
        MyBase.new()
        mobjDevice = Device
        ' The flag is set before Recreate because Recreate and both color setters branch on it.
        mblnUseShaders = UseShaders
        Recreate()
    End Sub
    ' Private to D3D
    Protected Friend mobjD3DMaterial As Microsoft.DirectX.Direct3D.Material
    Protected Friend mobjDevice As Microsoft.DirectX.Direct3D.Device = Nothing

    Protected Friend mblnUseShaders As Boolean = True
    ''' <summary>
    ''' Checked by the Device, Ambient and Diffuse setters, by Render(BaseMesh) and by Recreate,
    ''' which throw ObjectDisposedException once it is set.
    ''' </summary>
    Friend disposedValue As Boolean = False        ' To detect redundant calls

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The device is only dereferenced, not disposed; it was supplied by the caller.
                mobjDevice = Nothing
                If Not mobjEffect Is Nothing Then mobjEffect.Dispose()
                mobjEffect = Nothing
                mobjAmbientHandle = Nothing
                mobjDiffuseHandle = Nothing
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) does no cleanup.
        Me.disposedValue = True
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
