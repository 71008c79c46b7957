' Stand-in for Managed DirectX 9 (Microsoft.DirectX.Direct3D): value types and state holders. A device
' here keeps every state the code sets so that reading it back gives what was set; nothing is rendered.
Imports System.Drawing

Namespace Microsoft.DirectX.Direct3D

    Public Partial Structure Viewport
        Public X As Integer
        Public Y As Integer
        Public Width As Integer
        Public Height As Integer
        Public MinZ As Single
        Public MaxZ As Single
    End Structure

    Public Partial Structure ColorValue
        Public Red As Single
        Public Green As Single
        Public Blue As Single
        Public Alpha As Single

        Public Sub New(ByVal r As Single, ByVal g As Single, ByVal b As Single)
            Me.New(r, g, b, 1.0F)
        End Sub
        Public Sub New(ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
            Red = r : Green = g : Blue = b : Alpha = a
        End Sub
        Public Shared Function FromColor(ByVal c As Color) As ColorValue
            Return New ColorValue(c.R / 255.0F, c.G / 255.0F, c.B / 255.0F, c.A / 255.0F)
        End Function
        Public Shared Function FromArgb(ByVal argb As Integer) As ColorValue
            Return FromColor(Color.FromArgb(argb))
        End Function
        Public Function ToArgb() As Integer
            Return ToColor().ToArgb()
        End Function
        Public Function ToColor() As Color
            Return Color.FromArgb(Clamp(Alpha), Clamp(Red), Clamp(Green), Clamp(Blue))
        End Function
        Private Shared Function Clamp(ByVal v As Single) As Integer
            Return CInt(Math.Max(0, Math.Min(255, v * 255)))
        End Function
        Public Overrides Function ToString() As String
            Return String.Format("R:{0} G:{1} B:{2} A:{3}", Red, Green, Blue, Alpha)
        End Function
    End Structure

    Public Partial Structure Material
        Public DiffuseColor As ColorValue
        Public AmbientColor As ColorValue
        Public SpecularColor As ColorValue
        Public EmissiveColor As ColorValue
        Public SpecularSharpness As Single

        Public Property Diffuse() As Color
            Get
                Return DiffuseColor.ToColor()
            End Get
            Set(ByVal value As Color)
                DiffuseColor = ColorValue.FromColor(value)
            End Set
        End Property
        Public Property Ambient() As Color
            Get
                Return AmbientColor.ToColor()
            End Get
            Set(ByVal value As Color)
                AmbientColor = ColorValue.FromColor(value)
            End Set
        End Property
        Public Property Specular() As Color
            Get
                Return SpecularColor.ToColor()
            End Get
            Set(ByVal value As Color)
                SpecularColor = ColorValue.FromColor(value)
            End Set
        End Property
        Public Property Emissive() As Color
            Get
                Return EmissiveColor.ToColor()
            End Get
            Set(ByVal value As Color)
                EmissiveColor = ColorValue.FromColor(value)
            End Set
        End Property
    End Structure

    ''' <summary>A light, either free-standing or one of a device's light slots.</summary>
    Public Partial Class Light
        Public Type As LightType = LightType.Point
        Public DiffuseColor As ColorValue
        Public SpecularColor As ColorValue
        Public AmbientColor As ColorValue
        Public Position As Vector3
        Public Direction As Vector3
        Public Range As Single
        Public Falloff As Single
        Public Attenuation0 As Single
        Public Attenuation1 As Single
        Public Attenuation2 As Single
        Public InnerConeAngle As Single
        Public OuterConeAngle As Single
        Public Enabled As Boolean

        Public Property Diffuse() As Color
            Get
                Return DiffuseColor.ToColor()
            End Get
            Set(ByVal value As Color)
                DiffuseColor = ColorValue.FromColor(value)
            End Set
        End Property
        Public Property Specular() As Color
            Get
                Return SpecularColor.ToColor()
            End Get
            Set(ByVal value As Color)
                SpecularColor = ColorValue.FromColor(value)
            End Set
        End Property
        Public Property Ambient() As Color
            Get
                Return AmbientColor.ToColor()
            End Get
            Set(ByVal value As Color)
                AmbientColor = ColorValue.FromColor(value)
            End Set
        End Property

        ''' <summary>A slot is the device's own light, so what is set on it is in force already.</summary>
        Public Sub Update()
        End Sub

        Public Sub FromLight(ByVal Source As Light)
            If Source Is Nothing Then Throw New ArgumentNullException("Source")
            Type = Source.Type : DiffuseColor = Source.DiffuseColor : SpecularColor = Source.SpecularColor
            AmbientColor = Source.AmbientColor : Position = Source.Position : Direction = Source.Direction
            Range = Source.Range : Falloff = Source.Falloff : Attenuation0 = Source.Attenuation0
            Attenuation1 = Source.Attenuation1 : Attenuation2 = Source.Attenuation2
            InnerConeAngle = Source.InnerConeAngle : OuterConeAngle = Source.OuterConeAngle
        End Sub

        Friend Function Copy() As Light
            Return DirectCast(MemberwiseClone(), Light)
        End Function
    End Class

    ''' <summary>The light slots of a device; a slot is made on first use.</summary>
    Public Partial Class LightsCollection
        Implements IEnumerable
        Private mobjLights As New Dictionary(Of Integer, Light)

        Default Public ReadOnly Property Item(ByVal index As Integer) As Light
            Get
                If index < 0 Then Throw New ArgumentOutOfRangeException("index")
                SyncLock mobjLights
                    If Not mobjLights.ContainsKey(index) Then mobjLights.Add(index, New Light)
                    Return mobjLights(index)
                End SyncLock
            End Get
        End Property
        Public ReadOnly Property Count() As Integer
            Get
                Return mobjLights.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mobjLights.Values.GetEnumerator()
        End Function
        Friend Function Snapshot() As Dictionary(Of Integer, Light)
            Dim copy As New Dictionary(Of Integer, Light)
            For Each kv As KeyValuePair(Of Integer, Light) In mobjLights
                copy.Add(kv.Key, kv.Value.Copy())
            Next
            Return copy
        End Function
        Friend Sub Restore(ByVal saved As Dictionary(Of Integer, Light))
            For Each kv As KeyValuePair(Of Integer, Light) In saved
                Item(kv.Key).FromLight(kv.Value)
                Item(kv.Key).Enabled = kv.Value.Enabled
            Next
        End Sub
    End Class

    Public Partial Class RenderStateManager
        Public AlphaBlendEnable As Boolean
        Public AlphaTestEnable As Boolean
        Public AlphaFunction As Compare = Compare.Always
        Public ReferenceAlpha As Integer
        Public SourceBlend As Blend = Blend.One
        Public DestinationBlend As Blend = Blend.Zero
        Public BlendOperation As BlendOperation = BlendOperation.Add
        Public SeparateAlphaBlendEnabled As Boolean
        Public AlphaSourceBlend As Blend = Blend.One
        Public AlphaDestinationBlend As Blend = Blend.Zero
        Public AlphaBlendOperation As BlendOperation = BlendOperation.Add
        Public Ambient As Color = Color.FromArgb(0)
        Public AmbientMaterialSource As ColorSource = ColorSource.Material
        Public DiffuseMaterialSource As ColorSource = ColorSource.Color1
        Public SpecularMaterialSource As ColorSource = ColorSource.Color2
        Public EmissiveMaterialSource As ColorSource = ColorSource.Material
        Public ColorVertex As Boolean = True
        Public CullMode As Cull = Cull.CounterClockwise
        Public FillMode As FillMode = FillMode.Solid
        Public ShadeMode As ShadeMode = ShadeMode.Gouraud
        Public Lighting As Boolean = True
        Public NormalizeNormals As Boolean
        Public SpecularEnable As Boolean
        ''' <summary>
        ''' Z testing starts on here whatever the present parameters say. In Direct3D 9 it starts on
        ''' only when the device was made with an automatic depth stencil buffer, and starts off
        ''' otherwise.
        ''' </summary>
        Public ZBufferEnable As Boolean = True
        Public ZBufferWriteEnable As Boolean = True
        Public ZBufferFunction As Compare = Compare.LessEqual
        Public UseWBuffer As Boolean
        Public StencilEnable As Boolean
        Public StencilFunction As Compare = Compare.Always
        Public StencilPass As StencilOperation = StencilOperation.Keep
        Public StencilFail As StencilOperation = StencilOperation.Keep
        Public StencilZBufferFail As StencilOperation = StencilOperation.Keep
        Public ReferenceStencil As Integer
        Public StencilMask As Integer = -1
        Public StencilWriteMask As Integer = -1
        Public ScissorTestEnable As Boolean
        Public TextureFactor As Integer = -1
        Public FogEnable As Boolean
        Public FogColor As Color
        Public FogTableMode As FogMode = FogMode.None
        Public FogVertexMode As FogMode = FogMode.None
        Public FogStart As Single
        Public FogEnd As Single = 1
        Public FogDensity As Single = 1
        Public RangeFogEnable As Boolean
        Public DitherEnable As Boolean
        Public PointSize As Single = 1
        Public PointSizeMin As Single = 1
        Public PointSizeMax As Single = 64
        Public PointScaleA As Single = 1
        Public PointScaleB As Single
        Public PointScaleC As Single
        Public PointSpriteEnable As Boolean
        Public PointScaleEnable As Boolean
        Public MultiSampleAntiAlias As Boolean = True
        Public ColorWriteEnable As ColorWriteEnable = ColorWriteEnable.RedGreenBlueAlpha
        Public VertexBlend As VertexBlend = VertexBlend.Disable
        Public IndexedVertexBlendEnable As Boolean
        Public Clipping As Boolean = True
        Public DepthBias As Single
        Public SlopeScaleDepthBias As Single
        Public BlendFactor As Color = Color.White

        Friend Function Copy() As RenderStateManager
            Return DirectCast(MemberwiseClone(), RenderStateManager)
        End Function
    End Class

    Public Partial Class TextureStateManager
        Public ColorOperation As TextureOperation
        Public ColorArgument0 As TextureArgument = TextureArgument.Current
        Public ColorArgument1 As TextureArgument = TextureArgument.TextureColor
        Public ColorArgument2 As TextureArgument = TextureArgument.Current
        Public AlphaOperation As TextureOperation
        Public AlphaArgument0 As TextureArgument = TextureArgument.Current
        Public AlphaArgument1 As TextureArgument = TextureArgument.TextureColor
        Public AlphaArgument2 As TextureArgument = TextureArgument.Current
        Public ResultArgument As TextureArgument = TextureArgument.Current
        Public TextureCoordinateIndex As Integer
        Public TextureTransform As TextureTransform = TextureTransform.Disable
        Public BumpEnvironmentMaterial00 As Single
        Public BumpEnvironmentMaterial01 As Single
        Public BumpEnvironmentMaterial10 As Single
        Public BumpEnvironmentMaterial11 As Single
        Public BumpEnvironmentLuminanceScale As Single
        Public BumpEnvironmentLuminanceOffset As Single
        Public ConstantColor As Color

        Public Sub New(ByVal Stage As Integer)
            ' Stage 0 modulates the texture with the diffuse colour, later stages start disabled.
            ColorOperation = If(Stage = 0, TextureOperation.Modulate, TextureOperation.Disable)
            AlphaOperation = If(Stage = 0, TextureOperation.SelectArg1, TextureOperation.Disable)
            If Stage = 0 Then AlphaArgument1 = TextureArgument.TextureColor
            TextureCoordinateIndex = Stage
        End Sub
        Friend Function Copy() As TextureStateManager
            Return DirectCast(MemberwiseClone(), TextureStateManager)
        End Function
    End Class

    Public Partial Class SamplerStateManager
        Public AddressU As TextureAddress = TextureAddress.Wrap
        Public AddressV As TextureAddress = TextureAddress.Wrap
        Public AddressW As TextureAddress = TextureAddress.Wrap
        Public BorderColor As Color
        Public MagFilter As TextureFilter = TextureFilter.Point
        Public MinFilter As TextureFilter = TextureFilter.Point
        Public MipFilter As TextureFilter = TextureFilter.None
        Public MipMapLevelOfDetailBias As Single
        Public MaxMipLevel As Integer
        Public MaxAnisotropy As Integer = 1

        Friend Function Copy() As SamplerStateManager
            Return DirectCast(MemberwiseClone(), SamplerStateManager)
        End Function
    End Class

    ''' <summary>Per-stage state holders (texture stages, samplers), made on first use.</summary>
    Public Partial Class StageCollection(Of T As Class)
        Private mobjItems As New Dictionary(Of Integer, T)
        Private mobjMake As Func(Of Integer, T)

        Friend Sub New(ByVal Make As Func(Of Integer, T))
            mobjMake = Make
        End Sub
        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                If index < 0 Then Throw New ArgumentOutOfRangeException("index")
                SyncLock mobjItems
                    If Not mobjItems.ContainsKey(index) Then mobjItems.Add(index, mobjMake(index))
                    Return mobjItems(index)
                End SyncLock
            End Get
        End Property
        Friend Function Snapshot(ByVal CopyOf As Func(Of T, T)) As Dictionary(Of Integer, T)
            Dim copy As New Dictionary(Of Integer, T)
            SyncLock mobjItems
                For Each kv As KeyValuePair(Of Integer, T) In mobjItems
                    copy.Add(kv.Key, CopyOf(kv.Value))
                Next
            End SyncLock
            Return copy
        End Function
        Friend Sub Restore(ByVal saved As Dictionary(Of Integer, T), ByVal CopyOf As Func(Of T, T))
            SyncLock mobjItems
                mobjItems.Clear()
                For Each kv As KeyValuePair(Of Integer, T) In saved
                    mobjItems.Add(kv.Key, CopyOf(kv.Value))
                Next
            End SyncLock
        End Sub
    End Class

    Public Partial Class Transforms
        Public World As Matrix = Matrix.Identity
        Public World1 As Matrix = Matrix.Identity
        Public World2 As Matrix = Matrix.Identity
        Public World3 As Matrix = Matrix.Identity
        Public View As Matrix = Matrix.Identity
        Public Projection As Matrix = Matrix.Identity
        Public Texture0 As Matrix = Matrix.Identity
        Public Texture1 As Matrix = Matrix.Identity
        Public Texture2 As Matrix = Matrix.Identity
        Public Texture3 As Matrix = Matrix.Identity
        Public Texture4 As Matrix = Matrix.Identity
        Public Texture5 As Matrix = Matrix.Identity
        Public Texture6 As Matrix = Matrix.Identity
        Public Texture7 As Matrix = Matrix.Identity

        Friend Function Copy() As Transforms
            Return DirectCast(MemberwiseClone(), Transforms)
        End Function
        Friend Property Item(ByVal Kind As TransformType) As Matrix
            Get
                Select Case Kind
                    Case TransformType.World : Return World
                    Case TransformType.World1 : Return World1
                    Case TransformType.World2 : Return World2
                    Case TransformType.World3 : Return World3
                    Case TransformType.View : Return View
                    Case TransformType.Projection : Return Projection
                    Case TransformType.Texture0 : Return Texture0
                    Case TransformType.Texture1 : Return Texture1
                    Case TransformType.Texture2 : Return Texture2
                    Case TransformType.Texture3 : Return Texture3
                    Case TransformType.Texture4 : Return Texture4
                    Case TransformType.Texture5 : Return Texture5
                    Case TransformType.Texture6 : Return Texture6
                    Case TransformType.Texture7 : Return Texture7
                End Select
                Throw New ArgumentOutOfRangeException("Kind")
            End Get
            Set(ByVal value As Matrix)
                Select Case Kind
                    Case TransformType.World : World = value
                    Case TransformType.World1 : World1 = value
                    Case TransformType.World2 : World2 = value
                    Case TransformType.World3 : World3 = value
                    Case TransformType.View : View = value
                    Case TransformType.Projection : Projection = value
                    Case TransformType.Texture0 : Texture0 = value
                    Case TransformType.Texture1 : Texture1 = value
                    Case TransformType.Texture2 : Texture2 = value
                    Case TransformType.Texture3 : Texture3 = value
                    Case TransformType.Texture4 : Texture4 = value
                    Case TransformType.Texture5 : Texture5 = value
                    Case TransformType.Texture6 : Texture6 = value
                    Case TransformType.Texture7 : Texture7 = value
                    Case Else : Throw New ArgumentOutOfRangeException("Kind")
                End Select
            End Set
        End Property
    End Class

    Public Partial Class PresentParameters
        Implements ICloneable
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect = SwapEffect.Discard
        Public PresentationInterval As PresentInterval = PresentInterval.Default
        Public BackBufferWidth As Integer
        Public BackBufferHeight As Integer
        Public BackBufferFormat As Format = Format.Unknown
        Public BackBufferCount As Integer = 1
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat = DepthFormat.Unknown
        Public MultiSample As MultiSampleType = MultiSampleType.None
        Public MultiSampleQuality As Integer
        Public DeviceWindow As System.Windows.Forms.Control
        Public DeviceWindowHandle As IntPtr
        Public PresentFlag As PresentFlag = PresentFlag.None
        Public FullScreenRefreshRateInHz As Integer
        Public ForceNoMultiThreadedFlag As Boolean

        Public Sub New()
        End Sub
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    Public Partial Structure DisplayMode
        Public Width As Integer
        Public Height As Integer
        Public RefreshRate As Integer
        Public Format As Format
        Public Overrides Function ToString() As String
            Return String.Format("{0}x{1} {2}", Width, Height, Format)
        End Function
    End Structure

    Public Partial Structure DeviceCaps
        Public SupportsHardwareTransformAndLight As Boolean
        Public SupportsPureDevice As Boolean
        Public SupportsHardwareRasterization As Boolean
        Public SupportsDrawPrimitives2 As Boolean
        Public SupportsDrawPrimitives2Ex As Boolean
    End Structure

    Public Partial Structure TextureCaps
        Public SupportsPower2 As Boolean
        Public SupportsNonPower2Conditional As Boolean
        Public SupportsSquareOnly As Boolean
        Public SupportsAlpha As Boolean
        Public SupportsCubeMap As Boolean
        Public SupportsMipMap As Boolean
        Public SupportsProjected As Boolean
    End Structure

    Public Partial Structure FilterCaps
        Public SupportsMagnifyPoint As Boolean
        Public SupportsMagnifyLinear As Boolean
        Public SupportsMagnifyAnisotropic As Boolean
        Public SupportsMinifyPoint As Boolean
        Public SupportsMinifyLinear As Boolean
        Public SupportsMinifyAnisotropic As Boolean
        Public SupportsMipMapPoint As Boolean
        Public SupportsMipMapLinear As Boolean
    End Structure

    Public Partial Structure TextureOperationCaps
        Public SupportsDisable As Boolean
        Public SupportsSelectArgument1 As Boolean
        Public SupportsSelectArgument2 As Boolean
        Public SupportsModulate As Boolean
        Public SupportsAdd As Boolean
        Public SupportsBlendTextureAlpha As Boolean
        Public SupportsBumpEnvironmentMap As Boolean
        Public SupportsBumpEnvironmentMapLuminance As Boolean
        Public SupportsDotProduct3 As Boolean
        Public SupportsMultiplyAdd As Boolean
        Public SupportsLerp As Boolean
    End Structure

    ''' <summary>What the stand-in device offers: a shader model 2.0 class device with eight lights and stages.</summary>
    Public Partial Structure Caps
        Public DeviceType As DeviceType
        Public AdapterOrdinal As Integer
        Public MasterAdapterOrdinal As Integer
        Public DeviceCaps As DeviceCaps
        Public TextureCaps As TextureCaps
        Public MaxActiveLights As Integer
        Public MaxSimultaneousTextures As Integer
        Public MaxTextureBlendStages As Integer
        Public MaxStreams As Integer
        Public MaxTextureWidth As Integer
        Public MaxTextureHeight As Integer
        Public MaxPrimitiveCount As Integer
        Public MaxVertexIndex As Integer
        Public Property MaxPointSize As Single
        Public MaxTextureRepeat As Integer
        Public TextureFilterCaps As FilterCaps
        Public StretchRectangleFilterCaps As FilterCaps
        Public TextureOperationCaps As TextureOperationCaps
        Public MaxUserClipPlanes As Integer
        Public MaxVertexBlendMatrices As Integer
        Public MaxVertexShaderConst As Integer
        Public VertexShaderVersion As Version
        Public PixelShaderVersion As Version
        Public NumberSimultaneousRts As Integer
    End Structure

    Public Partial Structure AdapterDetails
        Public Description As String
        Public DriverName As String
        Public DeviceName As String
        Public DriverVersion As Version
        Public VendorId As Integer
        Public DeviceId As Integer
        Public DeviceIdentifier As Guid
        Public SubSystemId As Integer
        Public Revision As Integer
        Public WhqlLevel As Integer
    End Structure

    Public Partial Structure SurfaceDescription
        Public Format As Format
        Public Type As ResourceType
        Public Usage As Usage
        Public Pool As Pool
        Public MultiSampleType As MultiSampleType
        Public MultiSampleQuality As Integer
        Public Width As Integer
        Public Height As Integer
    End Structure

    Public Partial Structure VertexBufferDescription
        Public Format As Format
        Public Type As ResourceType
        Public Usage As Usage
        Public Pool As Pool
        Public Size As Integer
        Public VertexFormat As VertexFormats
    End Structure

    Public Partial Structure IndexBufferDescription
        Public Format As Format
        Public Type As ResourceType
        Public Usage As Usage
        Public Pool As Pool
        Public Size As Integer
        Public Is16BitIndices As Boolean
    End Structure

    Public Partial Structure ImageInformation
        Public Width As Integer
        Public Height As Integer
        Public Depth As Integer
        Public MipLevels As Integer
        Public Format As Format
        Public ResourceType As ResourceType
        Public ImageFileFormat As ImageFileFormat
    End Structure

    Public Partial Structure VertexElement
        Public Stream As Short
        Public Offset As Short
        Public DeclarationType As DeclarationType
        Public DeclarationMethod As DeclarationMethod
        Public DeclarationUsage As DeclarationUsage
        Public UsageIndex As Byte

        Public Shared ReadOnly VertexDeclarationEnd As New VertexElement(255, 0, DeclarationType.Unused, DeclarationMethod.Default, DeclarationUsage.Position, 0)

        Public Sub New(ByVal Stream As Short, ByVal Offset As Short, ByVal DeclType As DeclarationType, ByVal DeclMethod As DeclarationMethod, ByVal DeclUsage As DeclarationUsage, ByVal UsageIndex As Byte)
            Me.Stream = Stream : Me.Offset = Offset : DeclarationType = DeclType
            DeclarationMethod = DeclMethod : DeclarationUsage = DeclUsage : Me.UsageIndex = UsageIndex
        End Sub
    End Structure

    Public Partial Class VertexDeclaration
        Implements IDisposable
        Private mobjDevice As Device

        Public Sub New(ByVal Device As Device, ByVal Elements As VertexElement())
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
            If Elements Is Nothing Then Throw New ArgumentNullException("Elements")
            ' Elements is only checked for null and is then dropped, neither kept nor validated.
            ' The Managed DirectX class builds a Direct3D declaration from the array.
            mobjDevice = Device
        End Sub
        Public ReadOnly Property Device() As Device
            Get
                Return mobjDevice
            End Get
        End Property
        ''' <summary>
        ''' The body is empty, so nothing is released here. The Managed DirectX class frees its
        ''' Direct3D declaration on Dispose.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Partial Structure AttributeRange
        Public AttributeId As Integer
        Public FaceStart As Integer
        Public FaceCount As Integer
        Public VertexStart As Integer
        Public VertexCount As Integer
    End Structure

    Public Partial Structure DeviceCreationParameters
        Public AdapterOrdinal As Integer
        Public DeviceType As DeviceType
        Public FocusWindow As System.Windows.Forms.Control
        Public Behavior As Behavior
    End Structure

    ''' <summary>What ValidateDevice reports: the passes the current states need, and whether they can be drawn.</summary>
    Public Partial Structure ValidateDeviceParams
        Public Result As ResultCode
        Public NumberOfPasses As Integer
        ''' <summary>The device's ValidateDevice gives the number of passes; none means the states fail.</summary>
        Public Shared Widening Operator CType(ByVal NumberOfPasses As Integer) As ValidateDeviceParams
            Dim p As ValidateDeviceParams
            p.NumberOfPasses = NumberOfPasses
            p.Result = If(NumberOfPasses > 0, ResultCode.Success, ResultCode.NotAvailable)
            Return p
        End Operator
    End Structure

    Public Partial Class VertexInformation
        Private Sub New()
        End Sub

        ''' <summary>
        ''' One element per part of Format, in the order and at the offsets the format lays them out
        ''' (position, blend weights, normal, point size, diffuse, specular, texture sets), ended by
        ''' VertexDeclarationEnd.
        ''' </summary>
        Public Shared Function DeclaratorFromFormat(ByVal Format As VertexFormats) As VertexElement()
            Dim list As New List(Of VertexElement)
            Dim offset As Short = 0
            For Each e As KeyValuePair(Of String, Integer) In FvfLayout.Elements(Format)
                Dim type As DeclarationType = DeclarationType.Float3
                Dim usage As DeclarationUsage
                Dim index As Byte = 0
                Select Case e.Key
                    Case "P"
                        type = If(e.Value = 16, DeclarationType.Float4, DeclarationType.Float3)
                        usage = If((Format And VertexFormats.PositionMask) = VertexFormats.Transformed, DeclarationUsage.PositionTransformed, DeclarationUsage.Position)
                    Case "B"
                        ' Every blend entry becomes a BlendWeight element here. The D3DX
                        ' declarator turns the last beta into a BlendIndices element when Format
                        ' asks for UByte4 or colour indices.
                        type = CType(e.Value \ 4 - 1, DeclarationType)
                        usage = DeclarationUsage.BlendWeight
                    Case "N"
                        usage = DeclarationUsage.Normal
                    Case "S"
                        type = DeclarationType.Float1
                        usage = DeclarationUsage.PointSize
                    Case "D", "Sp"
                        type = DeclarationType.Color
                        usage = DeclarationUsage.Color
                        index = If(e.Key = "D", CByte(0), CByte(1))
                    Case Else
                        ' Each texture set is typed Float2 here, whatever size Format gives it,
                        ' even though offset still advances by that size. The D3DX declarator
                        ' instead takes Float1, Float3 or Float4 from the format's texture
                        ' coordinate size.
                        type = DeclarationType.Float2
                        usage = DeclarationUsage.TextureCoordinate
                        index = CByte(e.Key.Substring(1))
                End Select
                list.Add(New VertexElement(0, offset, type, DeclarationMethod.Default, usage, index))
                offset += CShort(e.Value)
            Next
            list.Add(VertexElement.VertexDeclarationEnd)
            Return list.ToArray()
        End Function
    End Class

End Namespace
