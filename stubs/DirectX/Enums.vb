' Stand-in for Managed DirectX 9 (Microsoft.DirectX.Direct3D): the enumerations the project's files name.
' Values follow the Direct3D 9 numbering where callers cast or parse them.
Namespace Microsoft.DirectX.Direct3D

    Public Enum DeviceType
        Hardware = 1
        Reference = 2
        Software = 3
        NullReference = 4
    End Enum

    <Flags()> Public Enum CreateFlags
        FpuPreserve = &H2
        MultiThreaded = &H4
        PureDevice = &H10
        SoftwareVertexProcessing = &H20
        HardwareVertexProcessing = &H40
        MixedVertexProcessing = &H80
    End Enum

    ''' <summary>
    ''' Only some of the Direct3D 9 formats are named here. For example, G16R16F (112) and G32R32F
    ''' (115), which Direct3D 9 defines, fall between the floating-point values listed below but are
    ''' not named in this stub.
    ''' </summary>
    Public Enum Format
        Unknown = 0
        R8G8B8 = 20
        A8R8G8B8 = 21
        X8R8G8B8 = 22
        R5G6B5 = 23
        X1R5G5B5 = 24
        A1R5G5B5 = 25
        A4R4G4B4 = 26
        R3G3B2 = 27
        A8 = 28
        A8R3G3B2 = 29
        X4R4G4B4 = 30
        A2B10G10R10 = 31
        A8B8G8R8 = 32
        X8B8G8R8 = 33
        G16R16 = 34
        A2R10G10B10 = 35
        A16B16G16R16 = 36
        L8 = 50
        V8U8 = 60
        L6V5U5 = 61
        X8L8V8U8 = 62
        Q8W8V8U8 = 63
        Index16 = 101
        Index32 = 102
        R16F = 111
        R32F = 114
        A16B16G16R16F = 113
        A32B32G32R32F = 116
    End Enum

    Public Enum DepthFormat
        Unknown = 0
        D32 = 71
        D15S1 = 73
        D24S8 = 75
        D24X8 = 77
        D24X4S4 = 79
        D16 = 80
        D16Lockable = 70
        D32SingleLockable = 82
        D24SingleS8 = 83
    End Enum

    Public Enum SwapEffect
        Discard = 1
        Flip = 2
        Copy = 3
    End Enum

    <Flags()> Public Enum PresentInterval
        [Default] = 0
        One = 1
        Two = 2
        Three = 4
        Four = 8
        Immediate = &H80000000
    End Enum

    <Flags()> Public Enum PresentFlag
        None = 0
        LockableBackBuffer = 1
        DiscardDepthStencil = 2
        DeviceClip = 4
        Video = &H10
    End Enum

    ''' <summary>
    ''' Only these sample counts are named here, whereas Managed DirectX's MultiSampleType also
    ''' names ThreeSamples and every count from there through SixteenSamples (values 3 to 16). A
    ''' cast such as CType(8, MultiSampleType) still holds 8, but that value has no name in this
    ''' stub.
    ''' </summary>
    Public Enum MultiSampleType
        None = 0
        NonMaskable = 1
        TwoSamples = 2
        FourSamples = 4
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
        Stencil = 4
    End Enum

    Public Enum Cull
        None = 1
        Clockwise = 2
        CounterClockwise = 3
    End Enum

    Public Enum FillMode
        Point = 1
        WireFrame = 2
        Solid = 3
    End Enum

    Public Enum ShadeMode
        Flat = 1
        Gouraud = 2
        Phong = 3
    End Enum

    Public Enum Blend
        Zero = 1
        One = 2
        SourceColor = 3
        InvSourceColor = 4
        SourceAlpha = 5
        InvSourceAlpha = 6
        DestinationAlpha = 7
        InvDestinationAlpha = 8
        DestinationColor = 9
        InvDestinationColor = 10
        SourceAlphaSat = 11
        BothSourceAlpha = 12
        BothInvSourceAlpha = 13
        BlendFactor = 14
        InvBlendFactor = 15
    End Enum

    Public Enum BlendOperation
        Add = 1
        Subtract = 2
        RevSubtract = 3
        Min = 4
        Max = 5
    End Enum

    Public Enum Compare
        Never = 1
        Less = 2
        Equal = 3
        LessEqual = 4
        Greater = 5
        NotEqual = 6
        GreaterEqual = 7
        Always = 8
    End Enum

    Public Enum StencilOperation
        Keep = 1
        Zero = 2
        Replace = 3
        IncrementSaturation = 4
        DecrementSaturation = 5
        Invert = 6
        Increment = 7
        Decrement = 8
    End Enum

    Public Enum ColorSource
        Material = 0
        Color1 = 1
        Color2 = 2
    End Enum

    Public Enum FogMode
        None = 0
        Exp = 1
        Exp2 = 2
        Linear = 3
    End Enum

    Public Enum ZBufferType
        DontUseZBuffer = 0
        UseZBuffer = 1
        UseWBuffer = 2
    End Enum

    <Flags()> Public Enum VertexFormats
        None = 0
        Position = &H2
        Transformed = &H4
        PositionBlend1 = &H6
        PositionBlend2 = &H8
        PositionBlend3 = &HA
        PositionBlend4 = &HC
        PositionBlend5 = &HE
        PositionW = &H4002
        Normal = &H10
        PointSize = &H20
        Diffuse = &H40
        Specular = &H80
        Texture0 = &H0
        Texture1 = &H100
        Texture2 = &H200
        Texture3 = &H300
        Texture4 = &H400
        Texture5 = &H500
        Texture6 = &H600
        Texture7 = &H700
        Texture8 = &H800
        TextureCountMask = &HF00
        PositionMask = &H400E
        LastBetaUByte4 = &H1000
        LastBetaD3DColor = &H8000
    End Enum

    Public Enum PrimitiveType
        PointList = 1
        LineList = 2
        LineStrip = 3
        TriangleList = 4
        TriangleStrip = 5
        TriangleFan = 6
    End Enum

    <Flags()> Public Enum Usage
        None = 0
        RenderTarget = &H1
        DepthStencil = &H2
        [WriteOnly] = &H8
        SoftwareProcessing = &H10
        DoNotClip = &H20
        Points = &H40
        RTPatches = &H80
        NPatches = &H100
        Dynamic = &H200
        AutoGenerateMipMap = &H400
    End Enum

    Public Enum Pool
        [Default] = 0
        Managed = 1
        SystemMemory = 2
        Scratch = 3
    End Enum

    <Flags()> Public Enum LockFlags
        None = 0
        [ReadOnly] = &H10
        Discard = &H2000
        NoOverwrite = &H1000
        NoSystemLock = &H800
        DoNotWait = &H4000
        NoDirtyUpdate = &H8000
    End Enum

    <Flags()> Public Enum Filter
        None = 1
        Point = 2
        Linear = 3
        Triangle = 4
        Box = 5
        MirrorU = &H10000
        MirrorV = &H20000
        MirrorW = &H40000
        Mirror = &H70000
        Dither = &H80000
    End Enum

    Public Enum TextureFilter
        None = 0
        Point = 1
        Linear = 2
        Anisotropic = 3
        PyramidalQuad = 6
        GaussianQuad = 7
    End Enum

    Public Enum TextureAddress
        Wrap = 1
        Mirror = 2
        Clamp = 3
        Border = 4
        MirrorOnce = 5
    End Enum

    Public Enum TextureOperation
        Disable = 1
        SelectArg1 = 2
        SelectArg2 = 3
        Modulate = 4
        Modulate2X = 5
        Modulate4X = 6
        Add = 7
        AddSigned = 8
        AddSigned2X = 9
        Subtract = 10
        AddSmooth = 11
        BlendDiffuseAlpha = 12
        BlendTextureAlpha = 13
        BlendFactorAlpha = 14
        BlendTextureAlphaPM = 15
        BlendCurrentAlpha = 16
        PreModulate = 17
        ModulateAlphaAddColor = 18
        ModulateColorAddAlpha = 19
        ModulateInvAlphaAddColor = 20
        ModulateInvColorAddAlpha = 21
        BumpEnvironmentMap = 22
        BumpEnvironmentMapLuminance = 23
        DotProduct3 = 24
        MultiplyAdd = 25
        Lerp = 26
    End Enum

    <Flags()> Public Enum TextureArgument
        SelectMask = &HF
        Diffuse = 0
        Current = 1
        TextureColor = 2
        Texture = 2
        TFactor = 3
        Specular = 4
        Temp = 5
        Constant = 6
        Complement = &H10
        AlphaReplicate = &H20
    End Enum

    <Flags()> Public Enum TextureTransform
        Disable = 0
        Count1 = 1
        Count2 = 2
        Count3 = 3
        Count4 = 4
        Projected = 256
    End Enum

    <Flags()> Public Enum TextureCoordinateIndex
        PassThru = 0
        CameraSpaceNormal = &H10000
        CameraSpacePosition = &H20000
        CameraSpaceReflectionVector = &H30000
        SphereMap = &H40000
    End Enum

    Public Enum TransformType
        View = 2
        Projection = 3
        Texture0 = 16
        Texture1 = 17
        Texture2 = 18
        Texture3 = 19
        Texture4 = 20
        Texture5 = 21
        Texture6 = 22
        Texture7 = 23
        World = 256
        World1 = 257
        World2 = 258
        World3 = 259
    End Enum

    Public Enum LightType
        Point = 1
        Spot = 2
        Directional = 3
    End Enum

    Public Enum StateBlockType
        All = 1
        PixelState = 2
        VertexState = 3
    End Enum

    Public Enum ResourceType
        Surface = 1
        Volume = 2
        Texture = 3
        VolumeTexture = 4
        CubeTexture = 5
        VertexBuffer = 6
        IndexBuffer = 7
    End Enum

    Public Enum BackBufferType
        Mono = 0
        Left = 1
        Right = 2
    End Enum

    Public Enum CubeMapFace
        PositiveX = 0
        NegativeX = 1
        PositiveY = 2
        NegativeY = 3
        PositiveZ = 4
        NegativeZ = 5
    End Enum

    Public Enum ImageFileFormat
        Bmp = 0
        Jpg = 1
        Tga = 2
        Png = 3
        Dds = 4
        Ppm = 5
        Dib = 6
        Hdr = 7
        Pfm = 8
    End Enum

    <Flags()> Public Enum SpriteFlags
        None = 0
        DoNotSaveState = &H1
        DoNotModifyRenderState = &H2
        ObjectSpace = &H4
        Billboard = &H8
        AlphaBlend = &H10
        SortTexture = &H20
        SortDepthFrontToBack = &H40
        SortDepthBackToFront = &H80
    End Enum

    <Flags()> Public Enum DrawTextFormat
        None = 0
        Top = &H0
        Left = &H0
        Center = &H1
        HorizontalCenter = &H1
        Right = &H2
        VerticalCenter = &H4
        Bottom = &H8
        WordBreak = &H10
        SingleLine = &H20
        ExpandTabs = &H40
        NoClip = &H100
        CalculateRect = &H400
        RtlReading = &H20000
    End Enum

    <Flags()> Public Enum MeshFlags
        Use32Bit = &H1
        DoNotClip = &H2
        Points = &H4
        RtPatches = &H8
        NPatches = &H4000
        VbSystemMem = &H10
        VbManaged = &H20
        VbWriteOnly = &H40
        VbDynamic = &H80
        VbSoftwareProcessing = &H8000
        IbSystemMem = &H100
        IbManaged = &H200
        IbWriteOnly = &H400
        IbDynamic = &H800
        IbSoftwareProcessing = &H10000
        VbShare = &H1000
        UseHardwareOnly = &H2000
        SystemMemory = &H110
        Managed = &H220
        [WriteOnly] = &H440
        Dynamic = &H880
        SoftwareProcessing = &H18000
        OptimizeCompact = &H1000000
        OptimizeAttributeSort = &H2000000
        OptimizeVertexCache = &H4000000
        OptimizeStripeReorder = &H8000000
        OptimizeIgnoreVerts = &H10000000
        OptimizeDoNotSplit = &H20000000
    End Enum

    <Flags()> Public Enum ShaderFlags
        None = 0
        Debug = &H1
        SkipValidation = &H2
        SkipOptimization = &H4
        PackMatrixRowMajor = &H8
        PackMatrixColumnMajor = &H10
        PartialPrecision = &H20
        ForceVertexShaderSoftwareNoOptimizations = &H40
        ForcePixelShaderSoftwareNoOptimizations = &H80
        NoPreShader = &H100
        AvoidFlowControl = &H200
        PreferFlowControl = &H400
        NotCloneable = &H800
    End Enum

    <Flags()> Public Enum FX
        None = 0
        DoNotSaveState = 1
        DoNotSaveShaderState = 2
        DoNotSaveSamplerState = 4
    End Enum

    Public Enum IncludeType
        Local = 0
        System = 1
    End Enum

    Public Enum DeclarationType
        Float1 = 0
        Float2 = 1
        Float3 = 2
        Float4 = 3
        Color = 4
        Ubyte4 = 5
        Short2 = 6
        Short4 = 7
        Unused = 17
    End Enum

    Public Enum DeclarationMethod
        [Default] = 0
        PartialU = 1
        PartialV = 2
        CrossUV = 3
        UV = 4
        Lookup = 5
        LookupPresampled = 6
    End Enum

    Public Enum DeclarationUsage
        Position = 0
        BlendWeight = 1
        BlendIndices = 2
        Normal = 3
        PointSize = 4
        TextureCoordinate = 5
        Tangent = 6
        BiNormal = 7
        TessellateFactor = 8
        PositionTransformed = 9
        Color = 10
        Fog = 11
        Depth = 12
        Sample = 13
    End Enum

    Public Enum VertexBlend
        Disable = 0
        OneWeights = 1
        TwoWeights = 2
        ThreeWeights = 3
        Tweening = 255
        ZeroWeights = 256
    End Enum

    <Flags()> Public Enum ColorWriteEnable
        Red = 1
        Green = 2
        Blue = 4
        Alpha = 8
        RedGreenBlueAlpha = 15
    End Enum

    Public Enum ParameterClass
        Scalar = 0
        Vector = 1
        MatrixRows = 2
        MatrixColumns = 3
        [Object] = 4
        Struct = 5
    End Enum

    Public Enum ParameterType
        Void = 0
        [Boolean] = 1
        [Integer] = 2
        Float = 3
        [String] = 4
        Texture = 5
    End Enum

    Public Enum ResultCode
        Success = 0
        ''' <summary>D3DERR_NOTAVAILABLE: the states set can't be drawn in one pass.</summary>
        NotAvailable = &H8876086A
    End Enum

End Namespace
