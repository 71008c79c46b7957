' Stand-in for Managed DirectX 9 (Microsoft.DirectX.Direct3D): Manager, Device (with its creation
' parameters and Behavior) and SwapChain.
' The device keeps every state set on it; Clear and Font.DrawText paint into a back-buffer bitmap with
' plain GDI, and Present copies that bitmap onto the target control, so a person sees the window is
' alive. Geometry is checked but not rasterised.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.DirectX.Direct3D

    Public Partial Class AdapterInformation
        Private mintAdapter As Integer
        Friend Sub New(ByVal Adapter As Integer)
            mintAdapter = Adapter
        End Sub
        Public ReadOnly Property Adapter() As Integer
            Get
                Return mintAdapter
            End Get
        End Property
        ''' <summary>The screen's current size, as X8R8G8B8.</summary>
        Public ReadOnly Property CurrentDisplayMode() As DisplayMode
            Get
                ' For every adapter ordinal, this gives the primary screen's bounds, a fixed
                ' X8R8G8B8 format and a fixed 60 Hz refresh rate. Managed DirectX reports the
                ' actual current mode of the adapter.
                Dim mode As New DisplayMode
                Dim bounds As Rectangle = Screen.PrimaryScreen.Bounds
                mode.Width = bounds.Width
                mode.Height = bounds.Height
                mode.Format = Format.X8R8G8B8
                mode.RefreshRate = 60
                Return mode
            End Get
        End Property
        ''' <summary>The modes for an adapter format: the current mode, in its own format.</summary>
        Public ReadOnly Property SupportedDisplayModes(Optional ByVal Format As Format = Format.X8R8G8B8) As DisplayModeCollection
            Get
                ' The only mode listed is the current one, and only when the asked format is
                ' X8R8G8B8. Managed DirectX lists every mode the adapter supports in that format.
                Dim modes As New DisplayModeCollection
                If CurrentDisplayMode.Format = Format Then modes.Add(CurrentDisplayMode)
                Return modes
            End Get
        End Property
        Public ReadOnly Property Information() As AdapterDetails
            Get
                ' The description, driver name and version are fixed here. Managed DirectX reports
                ' those of the installed driver.
                Dim info As New AdapterDetails
                info.Description = "Managed DirectX stand-in adapter"
                info.DriverName = "stand-in"
                info.DeviceName = "\\.\DISPLAY" & (mintAdapter + 1).ToString()
                info.DriverVersion = New Version(9, 0)
                Return info
            End Get
        End Property
    End Class

    Public Partial Class DisplayModeCollection
        Inherits List(Of DisplayMode)
    End Class

    Public Partial Class AdapterListCollection
        Implements IEnumerable
        Private mobjList As New List(Of AdapterInformation)
        Friend Sub New()
            ' This stub has exactly one adapter, ordinal 0, so CheckAdapter rejects any other
            ' ordinal. Managed DirectX lists one entry per display adapter.
            mobjList.Add(New AdapterInformation(0))
        End Sub
        Public ReadOnly Property Count() As Integer
            Get
                Return mobjList.Count
            End Get
        End Property
        Public ReadOnly Property [Default]() As AdapterInformation
            Get
                Return mobjList(0)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As AdapterInformation
            Get
                Return mobjList(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mobjList.GetEnumerator()
        End Function
    End Class

    Public Partial Class Manager
        Private Shared mobjAdapters As New AdapterListCollection

        Public Shared ReadOnly Property Adapters() As AdapterListCollection
            Get
                Return mobjAdapters
            End Get
        End Property

        Private Shared Sub CheckAdapter(ByVal Adapter As Integer)
            If Adapter < 0 OrElse Adapter >= mobjAdapters.Count Then Throw New InvalidCallException("No adapter " & Adapter)
        End Sub

        Public Shared Function GetDeviceCaps(ByVal Adapter As Integer, ByVal DeviceType As DeviceType) As Caps
            CheckAdapter(Adapter)
            ' Every device type gets the same fixed capabilities here. Managed DirectX fills Caps
            ' from what the driver reports.
            Dim c As New Caps
            c.DeviceType = DeviceType
            c.AdapterOrdinal = Adapter
            c.MasterAdapterOrdinal = Adapter
            c.DeviceCaps.SupportsHardwareTransformAndLight = True
            c.DeviceCaps.SupportsPureDevice = True
            c.DeviceCaps.SupportsHardwareRasterization = True
            c.DeviceCaps.SupportsDrawPrimitives2 = True
            c.DeviceCaps.SupportsDrawPrimitives2Ex = True
            c.TextureCaps.SupportsAlpha = True
            c.TextureCaps.SupportsCubeMap = True
            c.TextureCaps.SupportsMipMap = True
            c.TextureCaps.SupportsProjected = True
            c.MaxActiveLights = 8
            c.MaxSimultaneousTextures = 8
            c.MaxTextureBlendStages = 8
            c.MaxStreams = 16
            c.MaxTextureWidth = 4096
            c.MaxTextureHeight = 4096
            c.MaxPrimitiveCount = &HFFFFF
            c.MaxVertexIndex = &HFFFFF
            c.MaxPointSize = 64
            c.MaxTextureRepeat = 8192
            Dim filters As New FilterCaps
            filters.SupportsMagnifyPoint = True : filters.SupportsMagnifyLinear = True : filters.SupportsMagnifyAnisotropic = True
            filters.SupportsMinifyPoint = True : filters.SupportsMinifyLinear = True : filters.SupportsMinifyAnisotropic = True
            filters.SupportsMipMapPoint = True : filters.SupportsMipMapLinear = True
            c.TextureFilterCaps = filters
            c.StretchRectangleFilterCaps = filters
            With c.TextureOperationCaps
                .SupportsDisable = True : .SupportsSelectArgument1 = True : .SupportsSelectArgument2 = True
                .SupportsModulate = True : .SupportsAdd = True : .SupportsBlendTextureAlpha = True
                .SupportsBumpEnvironmentMap = True : .SupportsBumpEnvironmentMapLuminance = True
                .SupportsDotProduct3 = True : .SupportsMultiplyAdd = True : .SupportsLerp = True
            End With
            c.MaxUserClipPlanes = 6
            c.MaxVertexBlendMatrices = 4
            c.MaxVertexShaderConst = 256
            c.VertexShaderVersion = New Version(2, 0)
            c.PixelShaderVersion = New Version(2, 0)
            c.NumberSimultaneousRts = 1
            Return c
        End Function

        Public Shared Function CheckDeviceFormat(ByVal Adapter As Integer, ByVal DeviceType As DeviceType, ByVal AdapterFormat As Format, ByVal Usage As Usage, ByVal ResourceType As ResourceType, ByVal CheckFormat As Format) As Boolean
            CheckAdapter(Adapter)
            ' This stub accepts every format, usage and resource combination. Managed DirectX
            ' returns False for a combination the adapter cannot use.
            Return True
        End Function
        Public Shared Function CheckDeviceFormat(ByVal Adapter As Integer, ByVal DeviceType As DeviceType, ByVal AdapterFormat As Format, ByVal Usage As Usage, ByVal ResourceType As ResourceType, ByVal CheckFormat As Format, ByRef Result As Integer) As Boolean
            ' Result is always 0, the success code, since no check can fail here.
            Result = 0
            Return CheckDeviceFormat(Adapter, DeviceType, AdapterFormat, Usage, ResourceType, CheckFormat)
        End Function
        Public Shared Function CheckDeviceFormat(ByVal Adapter As Integer, ByVal DeviceType As DeviceType, ByVal AdapterFormat As Format, ByVal Usage As Usage, ByVal ResourceType As ResourceType, ByVal CheckFormat As DepthFormat) As Boolean
            CheckAdapter(Adapter)
            Return True
        End Function
        Public Shared Function CheckDeviceFormat(ByVal Adapter As Integer, ByVal DeviceType As DeviceType, ByVal AdapterFormat As Format, ByVal Usage As Usage, ByVal ResourceType As ResourceType, ByVal CheckFormat As DepthFormat, ByRef Result As Integer) As Boolean
            Result = 0
            Return CheckDeviceFormat(Adapter, DeviceType, AdapterFormat, Usage, ResourceType, CheckFormat)
        End Function
        Public Shared Function CheckDepthStencilMatch(ByVal Adapter As Integer, ByVal DeviceType As DeviceType, ByVal AdapterFormat As Format, ByVal RenderTargetFormat As Format, ByVal DepthStencilFormat As DepthFormat) As Boolean
            CheckAdapter(Adapter)
            ' Any depth-stencil format is reported as matching any render-target format, whereas
            ' Managed DirectX rejects pairings the adapter cannot combine.
            Return True
        End Function
        Public Shared Function CheckDepthStencilMatch(ByVal Adapter As Integer, ByVal DeviceType As DeviceType, ByVal AdapterFormat As Format, ByVal RenderTargetFormat As Format, ByVal DepthStencilFormat As DepthFormat, ByRef Result As Integer) As Boolean
            Result = 0
            Return CheckDepthStencilMatch(Adapter, DeviceType, AdapterFormat, RenderTargetFormat, DepthStencilFormat)
        End Function
    End Class

    Public Partial Class Device
        Implements IDisposable

        Private mobjTarget As Control
        Private mobjPresent As PresentParameters
        Private mintAdapter As Integer
        Private mobjType As DeviceType
        Private mobjFlags As CreateFlags
        Private mblnDisposed As Boolean
        Private mblnInScene As Boolean
        Private mobjBackBuffer As Surface
        Private mobjRenderTarget As Surface
        Private mobjDepthStencil As Surface
        Private mobjRenderState As New RenderStateManager
        Private mobjTextureStates As New StageCollection(Of TextureStateManager)(Function(i) New TextureStateManager(i))
        Private mobjSamplerStates As New StageCollection(Of SamplerStateManager)(Function(i) New SamplerStateManager)
        Private mobjTransform As New Transforms
        Private mobjLights As New LightsCollection
        Private mobjTextures As New Dictionary(Of Integer, BaseTexture)
        Private mobjStreams As New Dictionary(Of Integer, VertexBuffer)
        Private mobjMaterial As Material
        Private mobjViewport As Viewport
        Private mobjScissor As Rectangle
        Private mobjIndices As IndexBuffer
        Private mobjVertexFormat As VertexFormats
        Private mobjVertexDeclaration As VertexDeclaration

        Public Event DeviceLost As EventHandler
        Public Event DeviceReset As EventHandler
        Public Event DeviceResizing As System.ComponentModel.CancelEventHandler
        Public Event Disposing As EventHandler

        Public Sub New(ByVal Adapter As Integer, ByVal DeviceType As DeviceType, ByVal RenderWindow As Control, ByVal BehaviorFlags As CreateFlags, ByVal ParamArray PresentationParameters As PresentParameters())
            If RenderWindow Is Nothing Then Throw New ArgumentNullException("RenderWindow")
            If PresentationParameters Is Nothing OrElse PresentationParameters.Length = 0 OrElse PresentationParameters(0) Is Nothing Then
                Throw New ArgumentNullException("PresentationParameters")
            End If
            If Adapter < 0 OrElse Adapter >= Manager.Adapters.Count Then Throw New InvalidCallException("No adapter " & Adapter)
            If (BehaviorFlags And (CreateFlags.SoftwareVertexProcessing Or CreateFlags.HardwareVertexProcessing Or CreateFlags.MixedVertexProcessing)) = 0 Then
                Throw New InvalidCallException("A vertex processing flag is needed.")
            End If
            mintAdapter = Adapter
            mobjType = DeviceType
            mobjFlags = BehaviorFlags
            mobjTarget = RenderWindow
            AddHandler mobjTarget.Resize, AddressOf Target_Resize
            SetUp(PresentationParameters(0))
        End Sub

        Public Sub New(ByVal Adapter As Integer, ByVal DeviceType As DeviceType, ByVal RenderWindowHandle As IntPtr, ByVal BehaviorFlags As CreateFlags, ByVal ParamArray PresentationParameters As PresentParameters())
            ' Control.FromHandle gives Nothing for a window that is not a Windows Forms control,
            ' so such a handle fails here with ArgumentNullException. Direct3D accepts any window
            ' handle.
            Me.New(Adapter, DeviceType, Control.FromHandle(RenderWindowHandle), BehaviorFlags, PresentationParameters)
        End Sub

        Private Sub SetUp(ByVal pp As PresentParameters)
            mobjPresent = DirectCast(pp.Clone(), PresentParameters)
            Dim size As Size = If(mobjTarget Is Nothing, New Size(1, 1), mobjTarget.ClientSize)
            If mobjPresent.Windowed Then
                ' In windowed mode a zero size means the client area of the target.
                If mobjPresent.BackBufferWidth <= 0 Then mobjPresent.BackBufferWidth = Math.Max(1, size.Width)
                If mobjPresent.BackBufferHeight <= 0 Then mobjPresent.BackBufferHeight = Math.Max(1, size.Height)
                If mobjPresent.BackBufferFormat = Format.Unknown Then mobjPresent.BackBufferFormat = Manager.Adapters(mintAdapter).CurrentDisplayMode.Format
            ElseIf mobjPresent.BackBufferWidth <= 0 OrElse mobjPresent.BackBufferHeight <= 0 Then
                Throw New InvalidCallException("Full screen needs a back buffer size.")
            End If
            ' As Direct3D does, the size and format worked out are written back into the caller's parameters.
            pp.BackBufferWidth = mobjPresent.BackBufferWidth
            pp.BackBufferHeight = mobjPresent.BackBufferHeight
            pp.BackBufferFormat = mobjPresent.BackBufferFormat
            If mobjPresent.DeviceWindow Is Nothing Then mobjPresent.DeviceWindow = mobjTarget
            If mobjBackBuffer IsNot Nothing Then mobjBackBuffer.Dispose()
            mobjBackBuffer = New Surface(Me, mobjPresent.BackBufferWidth, mobjPresent.BackBufferHeight, mobjPresent.BackBufferFormat, Usage.RenderTarget, Pool.Default)
            mobjRenderTarget = mobjBackBuffer
            If mobjPresent.EnableAutoDepthStencil Then
                mobjDepthStencil = New Surface(Me, mobjPresent.BackBufferWidth, mobjPresent.BackBufferHeight, Format.Unknown, Usage.DepthStencil, Pool.Default)
            End If
            ResetViewport()
            mobjScissor = New Rectangle(0, 0, mobjPresent.BackBufferWidth, mobjPresent.BackBufferHeight)
        End Sub

        Private Sub ResetViewport()
            mobjViewport.X = 0
            mobjViewport.Y = 0
            mobjViewport.Width = mobjRenderTarget.Description.Width
            mobjViewport.Height = mobjRenderTarget.Description.Height
            mobjViewport.MinZ = 0
            mobjViewport.MaxZ = 1
        End Sub

        Private Sub Target_Resize(ByVal sender As Object, ByVal e As EventArgs)
            ' A windowed device whose back buffer follows its window is reset when the window changes.
            If mblnDisposed OrElse Not mobjPresent.Windowed Then Return
            Dim args As New System.ComponentModel.CancelEventArgs
            RaiseEvent DeviceResizing(Me, args)
            If args.Cancel Then Return
            Dim sz As Size = mobjTarget.ClientSize
            If sz.Width <= 0 OrElse sz.Height <= 0 Then Return
            Dim pp As PresentParameters = DirectCast(mobjPresent.Clone(), PresentParameters)
            pp.BackBufferWidth = sz.Width
            pp.BackBufferHeight = sz.Height
            Reset(pp)
        End Sub

        Private Sub CheckAlive()
            If mblnDisposed Then Throw New ObjectDisposedException("Device")
        End Sub

#Region "State"
        Public ReadOnly Property RenderState() As RenderStateManager
            Get
                Return mobjRenderState
            End Get
        End Property
        Public ReadOnly Property TextureState() As StageCollection(Of TextureStateManager)
            Get
                Return mobjTextureStates
            End Get
        End Property
        Public ReadOnly Property SamplerState() As StageCollection(Of SamplerStateManager)
            Get
                Return mobjSamplerStates
            End Get
        End Property
        Public ReadOnly Property Transform() As Transforms
            Get
                Return mobjTransform
            End Get
        End Property
        Public ReadOnly Property Lights() As LightsCollection
            Get
                Return mobjLights
            End Get
        End Property
        Public Property Material() As Material
            Get
                Return mobjMaterial
            End Get
            Set(ByVal value As Material)
                mobjMaterial = value
            End Set
        End Property
        Public Property Viewport() As Viewport
            Get
                Return mobjViewport
            End Get
            Set(ByVal value As Viewport)
                ' A viewport reaching past the render target is cut to it.
                Dim d As SurfaceDescription = mobjRenderTarget.Description
                value.X = Math.Max(0, value.X) : value.Y = Math.Max(0, value.Y)
                value.Width = Math.Min(value.Width, d.Width - value.X)
                value.Height = Math.Min(value.Height, d.Height - value.Y)
                If value.Width <= 0 OrElse value.Height <= 0 Then Throw New InvalidCallException("The viewport lies outside the render target.")
                mobjViewport = value
            End Set
        End Property
        Public Property ScissorRectangle() As Rectangle
            Get
                Return mobjScissor
            End Get
            Set(ByVal value As Rectangle)
                mobjScissor = value
            End Set
        End Property
        Public Property Indices() As IndexBuffer
            Get
                Return mobjIndices
            End Get
            Set(ByVal value As IndexBuffer)
                mobjIndices = value
            End Set
        End Property
        Public Property VertexFormat() As VertexFormats
            Get
                Return mobjVertexFormat
            End Get
            Set(ByVal value As VertexFormats)
                mobjVertexFormat = value
                mobjVertexDeclaration = Nothing
            End Set
        End Property
        Public Property VertexDeclaration() As VertexDeclaration
            Get
                Return mobjVertexDeclaration
            End Get
            Set(ByVal value As VertexDeclaration)
                mobjVertexDeclaration = value
            End Set
        End Property
        Public ReadOnly Property DeviceCaps() As Caps
            Get
                Return Manager.GetDeviceCaps(mintAdapter, mobjType)
            End Get
        End Property
        Public ReadOnly Property PresentationParameters() As PresentParameters
            Get
                Return DirectCast(mobjPresent.Clone(), PresentParameters)
            End Get
        End Property
        Public ReadOnly Property DisplayMode() As DisplayMode
            Get
                Return Manager.Adapters(mintAdapter).CurrentDisplayMode
            End Get
        End Property
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property

        Public Sub SetTransform(ByVal State As TransformType, ByVal Matrix As Matrix)
            mobjTransform.Item(State) = Matrix
        End Sub
        Public Sub MultiplyTransform(ByVal State As TransformType, ByVal Matrix As Matrix)
            mobjTransform.Item(State) = Microsoft.DirectX.Matrix.Multiply(mobjTransform.Item(State), Matrix)
        End Sub

        Public Sub SetTexture(ByVal Stage As Integer, ByVal Texture As BaseTexture)
            If Stage < 0 Then Throw New ArgumentOutOfRangeException("Stage")
            SyncLock mobjTextures
                mobjTextures(Stage) = Texture
            End SyncLock
        End Sub
        Public Function GetTexture(ByVal Stage As Integer) As BaseTexture
            SyncLock mobjTextures
                If mobjTextures.ContainsKey(Stage) Then Return mobjTextures(Stage)
            End SyncLock
            Return Nothing
        End Function

        Public Sub SetStreamSource(ByVal StreamNumber As Integer, ByVal StreamData As VertexBuffer, ByVal OffsetInBytes As Integer)
            If StreamNumber < 0 Then Throw New ArgumentOutOfRangeException("StreamNumber")
            ' OffsetInBytes is ignored, and the Stride overload below drops its stride. Only the
            ' buffer per stream number is kept, whereas Managed DirectX uses both to read the
            ' vertices.
            mobjStreams(StreamNumber) = StreamData
        End Sub
        Public Sub SetStreamSource(ByVal StreamNumber As Integer, ByVal StreamData As VertexBuffer, ByVal OffsetInBytes As Integer, ByVal Stride As Integer)
            SetStreamSource(StreamNumber, StreamData, OffsetInBytes)
        End Sub

        Friend Function SaveState() As Object()
            Return New Object() {mobjRenderState.Copy(), mobjTransform.Copy(), mobjLights.Snapshot(), _
                mobjTextureStates.Snapshot(Function(t) t.Copy()), mobjSamplerStates.Snapshot(Function(s) s.Copy()), _
                mobjMaterial, mobjViewport, mobjScissor, mobjVertexFormat, mobjVertexDeclaration, _
                New Dictionary(Of Integer, BaseTexture)(mobjTextures), mobjIndices}
        End Function
        Friend Sub RestoreState(ByVal saved As Object())
            mobjRenderState = DirectCast(saved(0), RenderStateManager).Copy()
            mobjTransform = DirectCast(saved(1), Transforms).Copy()
            mobjLights.Restore(DirectCast(saved(2), Dictionary(Of Integer, Light)))
            mobjTextureStates.Restore(DirectCast(saved(3), Dictionary(Of Integer, TextureStateManager)), Function(t) t.Copy())
            mobjSamplerStates.Restore(DirectCast(saved(4), Dictionary(Of Integer, SamplerStateManager)), Function(s) s.Copy())
            mobjMaterial = DirectCast(saved(5), Material)
            mobjViewport = DirectCast(saved(6), Viewport)
            mobjScissor = DirectCast(saved(7), Rectangle)
            mobjVertexFormat = DirectCast(saved(8), VertexFormats)
            mobjVertexDeclaration = DirectCast(saved(9), VertexDeclaration)
            SyncLock mobjTextures
                mobjTextures = New Dictionary(Of Integer, BaseTexture)(DirectCast(saved(10), Dictionary(Of Integer, BaseTexture)))
            End SyncLock
            mobjIndices = DirectCast(saved(11), IndexBuffer)
        End Sub
#End Region

#Region "Scene"
        Public Sub BeginScene()
            CheckAlive()
            If mblnInScene Then Throw New InvalidCallException("BeginScene called twice.")
            mblnInScene = True
        End Sub
        Public Sub EndScene()
            CheckAlive()
            If Not mblnInScene Then Throw New InvalidCallException("EndScene without BeginScene.")
            mblnInScene = False
        End Sub
        Friend ReadOnly Property InScene() As Boolean
            Get
                Return mblnInScene
            End Get
        End Property

        ''' <summary>Fills the viewport of the current render target with the colour (when Target is set).</summary>
        Public Sub Clear(ByVal Flags As ClearFlags, ByVal Color As Color, ByVal ZDepth As Single, ByVal Stencil As Integer)
            CheckAlive()
            If Flags = 0 Then Throw New InvalidCallException("Nothing to clear.")
            ' ZDepth and Stencil are never used. Only the colour target is painted, and the depth
            ' surface is not written.
            If (Flags And (ClearFlags.ZBuffer Or ClearFlags.Stencil)) <> 0 AndAlso mobjDepthStencil Is Nothing Then
                Throw New InvalidCallException("There is no depth buffer to clear.")
            End If
            If (Flags And ClearFlags.Target) <> 0 Then
                Dim area As New Rectangle(mobjViewport.X, mobjViewport.Y, mobjViewport.Width, mobjViewport.Height)
                If mobjRenderState.ScissorTestEnable Then area.Intersect(mobjScissor)
                mobjRenderTarget.Fill(area, Color)
            End If
        End Sub
        Public Sub Clear(ByVal Flags As ClearFlags, ByVal Color As Integer, ByVal ZDepth As Single, ByVal Stencil As Integer)
            Clear(Flags, System.Drawing.Color.FromArgb(Color), ZDepth, Stencil)
        End Sub

        ''' <summary>Draws text into the current render target (used by Font.DrawText).</summary>
        Friend Sub PaintText(ByVal Font As System.Drawing.Font, ByVal Text As String, ByVal Area As Rectangle, ByVal Format As DrawTextFormat, ByVal Color As Color)
            mobjRenderTarget.PaintText(Font, Text, Area, Format, Color)
        End Sub

        ''' <summary>Copies the back buffer onto the target control.</summary>
        Public Sub Present()
            Present(mobjPresent.DeviceWindow)
        End Sub
        Public Sub Present(ByVal OverrideWindow As Control)
            CheckAlive()
            If mblnInScene Then Throw New InvalidCallException("Present inside BeginScene/EndScene.")
            PresentTo(mobjBackBuffer, If(OverrideWindow, mobjTarget))
        End Sub
        Public Sub Present(ByVal SourceRectangle As Rectangle, ByVal DestinationRectangle As Rectangle, ByVal OverrideWindow As Control)
            ' Both rectangles are ignored: the whole back buffer is painted over the whole client
            ' area. Managed DirectX copies from and to the given rectangles.
            Present(OverrideWindow)
        End Sub

        Friend Shared Sub PresentTo(ByVal Source As Surface, ByVal Window As Control)
            If Window Is Nothing OrElse Window.IsDisposed OrElse Not Window.IsHandleCreated Then Return
            If Window.InvokeRequired Then
                Window.BeginInvoke(New Action(Of Surface, Control)(AddressOf PresentTo), Source, Window)
                Return
            End If
            Dim sz As Size = Window.ClientSize
            If sz.Width <= 0 OrElse sz.Height <= 0 Then Return
            Using g As Graphics = Window.CreateGraphics()
                Source.PaintOnto(g, New Rectangle(0, 0, sz.Width, sz.Height))
            End Using
        End Sub

        Public Sub Reset(ByVal ParamArray PresentationParameters As PresentParameters())
            CheckAlive()
            If PresentationParameters Is Nothing OrElse PresentationParameters.Length = 0 Then Throw New ArgumentNullException("PresentationParameters")
            RaiseEvent DeviceLost(Me, EventArgs.Empty)
            SetUp(PresentationParameters(0))
            RaiseEvent DeviceReset(Me, EventArgs.Empty)
        End Sub

        Public Function CheckCooperativeLevel() As Boolean
            ' This stub never loses the device, so the result is False only after Dispose. Managed
            ' DirectX also gives False while the device is lost or awaiting a reset.
            Return Not mblnDisposed
        End Function
        Public Function CheckCooperativeLevel(ByRef Result As Integer) As Boolean
            Result = 0
            Return CheckCooperativeLevel()
        End Function
        Public Sub TestCooperativeLevel()
            CheckAlive()
        End Sub
        Public Function ValidateDevice() As Integer
            ' This always gives one pass, whatever states are set. Managed DirectX returns the
            ' number of passes the driver needs and fails for state combinations it cannot render.
            Return 1
        End Function
#End Region

#Region "Surfaces"
        Public Function GetBackBuffer(ByVal SwapChain As Integer, ByVal BackBuffer As Integer, ByVal Type As BackBufferType) As Surface
            If SwapChain <> 0 OrElse BackBuffer < 0 OrElse BackBuffer >= Math.Max(1, mobjPresent.BackBufferCount) Then
                Throw New InvalidCallException("No such back buffer.")
            End If
            ' Every valid index gives the same single surface, and Type is not used.
            Return mobjBackBuffer
        End Function
        Public Function GetBackBuffer(ByVal BackBuffer As Integer, ByVal Type As BackBufferType) As Surface
            Return GetBackBuffer(0, BackBuffer, Type)
        End Function
        Public Function GetRenderTarget(ByVal Index As Integer) As Surface
            If Index <> 0 Then Return Nothing
            Return mobjRenderTarget
        End Function
        Public Sub SetRenderTarget(ByVal Index As Integer, ByVal Target As Surface)
            If Index <> 0 Then Throw New InvalidCallException("One render target only.")
            If Target Is Nothing Then Throw New ArgumentNullException("Target")
            mobjRenderTarget = Target
            ResetViewport()
        End Sub
        Public Function CreateRenderTarget(ByVal Width As Integer, ByVal Height As Integer, ByVal Format As Format, ByVal MultiSample As MultiSampleType, ByVal MultiSampleQuality As Integer, ByVal Lockable As Boolean) As Surface
            ' MultiSample, MultiSampleQuality and Lockable are ignored, so the surface is always
            ' plain.
            Return New Surface(Me, Width, Height, Format, Usage.RenderTarget, Pool.Default)
        End Function
        Public Sub StretchRectangle(ByVal SourceSurface As Surface, ByVal SourceRectangle As Rectangle, ByVal DestSurface As Surface, ByVal DestRectangle As Rectangle, ByVal Filter As TextureFilter)
            If SourceSurface Is Nothing Then Throw New ArgumentNullException("SourceSurface")
            If DestSurface Is Nothing Then Throw New ArgumentNullException("DestSurface")
            ' The filter argument is ignored; the copy is done by the surface itself.
            DestSurface.CopyFrom(SourceSurface, SourceRectangle, DestRectangle)
        End Sub
        Public Sub ColorFill(ByVal Surface As Surface, ByVal Rect As Rectangle, ByVal Color As Color)
            Surface.Fill(Rect, Color)
        End Sub
#End Region

#Region "Drawing (checked, not rasterised)"
        Private Sub CheckDraw(ByVal Count As Integer)
            CheckAlive()
            If Not mblnInScene Then Throw New InvalidCallException("Drawing outside BeginScene/EndScene.")
            If Count < 0 Then Throw New ArgumentOutOfRangeException("PrimitiveCount")
        End Sub
        Public Sub DrawPrimitives(ByVal PrimitiveType As PrimitiveType, ByVal StartVertex As Integer, ByVal PrimitiveCount As Integer)
            If Not mobjStreams.ContainsKey(0) OrElse mobjStreams(0) Is Nothing Then Throw New InvalidCallException("No stream source set.")
            CheckDraw(PrimitiveCount)
        End Sub
        Public Sub DrawIndexedPrimitives(ByVal PrimitiveType As PrimitiveType, ByVal BaseVertex As Integer, ByVal MinVertexIndex As Integer, ByVal NumVertices As Integer, ByVal StartIndex As Integer, ByVal PrimitiveCount As Integer)
            If mobjIndices Is Nothing Then Throw New InvalidCallException("No index buffer set.")
            CheckDraw(PrimitiveCount)
        End Sub
        Public Sub DrawUserPrimitives(ByVal PrimitiveType As PrimitiveType, ByVal PrimitiveCount As Integer, ByVal VertexStreamZeroData As Object)
            If VertexStreamZeroData Is Nothing Then Throw New ArgumentNullException("VertexStreamZeroData")
            CheckDraw(PrimitiveCount)
        End Sub
        Friend Sub DrawSubsetCount(ByVal Count As Integer)
            CheckDraw(Count)
        End Sub
#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            If mblnDisposed Then Return
            RaiseEvent Disposing(Me, EventArgs.Empty)
            If mobjTarget IsNot Nothing Then RemoveHandler mobjTarget.Resize, AddressOf Target_Resize
            mblnDisposed = True
        End Sub
        ''' <summary>The adapter, device type, window and behaviour flags the device was created with.</summary>
        Public ReadOnly Property CreationParameters() As DeviceCreationParameters
            Get
                Dim p As DeviceCreationParameters
                p.AdapterOrdinal = mintAdapter
                p.DeviceType = mobjType
                p.FocusWindow = mobjTarget
                p.Behavior = New Behavior(mobjFlags)
                Return p
            End Get
        End Property
    End Class

    ''' <summary>The CreateFlags of a device, one property a flag.</summary>
    Public Partial Class Behavior
        Private mobjFlags As CreateFlags
        Public Sub New(ByVal Flags As CreateFlags)
            mobjFlags = Flags
        End Sub
        Public ReadOnly Property PureDevice() As Boolean
            Get
                Return (mobjFlags And CreateFlags.PureDevice) <> 0
            End Get
        End Property
        Public ReadOnly Property HardwareVertexProcessing() As Boolean
            Get
                Return (mobjFlags And CreateFlags.HardwareVertexProcessing) <> 0
            End Get
        End Property
        Public ReadOnly Property SoftwareVertexProcessing() As Boolean
            Get
                Return (mobjFlags And CreateFlags.SoftwareVertexProcessing) <> 0
            End Get
        End Property
    End Class

    ''' <summary>An extra presentation target of a device, with its own back buffer.</summary>
    Public Partial Class SwapChain
        Implements IDisposable
        Private mobjDevice As Device
        Private mobjPresent As PresentParameters
        Private mobjBackBuffer As Surface
        Private mblnDisposed As Boolean

        Public Sub New(ByVal Device As Device, ByVal PresentationParameters As PresentParameters)
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
            If PresentationParameters Is Nothing Then Throw New ArgumentNullException("PresentationParameters")
            mobjDevice = Device
            mobjPresent = DirectCast(PresentationParameters.Clone(), PresentParameters)
            Dim w As Control = mobjPresent.DeviceWindow
            If mobjPresent.BackBufferWidth <= 0 Then mobjPresent.BackBufferWidth = If(w Is Nothing, 1, Math.Max(1, w.ClientSize.Width))
            If mobjPresent.BackBufferHeight <= 0 Then mobjPresent.BackBufferHeight = If(w Is Nothing, 1, Math.Max(1, w.ClientSize.Height))
            mobjBackBuffer = New Surface(Device, mobjPresent.BackBufferWidth, mobjPresent.BackBufferHeight, mobjPresent.BackBufferFormat, Usage.RenderTarget, Pool.Default)
        End Sub
        Public Function GetBackBuffer(ByVal BackBuffer As Integer, ByVal Type As BackBufferType) As Surface
            ' The index and Type are ignored, and the one back buffer is always returned without
            ' any range check.
            Return mobjBackBuffer
        End Function
        Public ReadOnly Property PresentParameters() As PresentParameters
            Get
                Return mobjPresent
            End Get
        End Property
        Public ReadOnly Property Device() As Device
            Get
                Return mobjDevice
            End Get
        End Property
        Public Sub Present()
            Device.PresentTo(mobjBackBuffer, mobjPresent.DeviceWindow)
        End Sub
        Public Sub Present(ByVal OverrideWindow As Control)
            Device.PresentTo(mobjBackBuffer, If(OverrideWindow, mobjPresent.DeviceWindow))
        End Sub
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property
        Public Sub Dispose() Implements IDisposable.Dispose
            mblnDisposed = True
        End Sub
    End Class

    ''' <summary>Captures the device state on Capture and puts it back on Apply.</summary>
    Public Partial Class StateBlock
        Implements IDisposable
        Private mobjDevice As Device
        Private mobjSaved As Object()
        Private mblnDisposed As Boolean

        Public Sub New(ByVal Device As Device, ByVal Type As StateBlockType)
            If Device Is Nothing Then Throw New ArgumentNullException("Device")
            mobjDevice = Device
            ' Type is ignored: the whole device state is saved. Managed DirectX records only the
            ' states that its StateBlockType names.
            mobjSaved = Device.SaveState()
        End Sub
        Public Sub Capture()
            mobjSaved = mobjDevice.SaveState()
        End Sub
        Public Sub Apply()
            If mblnDisposed Then Throw New ObjectDisposedException("StateBlock")
            mobjDevice.RestoreState(mobjSaved)
        End Sub
        Public ReadOnly Property Device() As Device
            Get
                Return mobjDevice
            End Get
        End Property
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return mblnDisposed
            End Get
        End Property
        Public Sub Dispose() Implements IDisposable.Dispose
            mblnDisposed = True
        End Sub
    End Class

    Public Partial Class GraphicsException
        Inherits DirectXException
        Public Sub New()
        End Sub
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class
    Public Partial Class InvalidCallException
        Inherits GraphicsException
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class
    Public Partial Class DeviceLostException
        Inherits GraphicsException
    End Class
    Public Partial Class DeviceNotResetException
        Inherits GraphicsException
    End Class
    Public Partial Class NotAvailableException
        Inherits GraphicsException
    End Class

End Namespace

Namespace Microsoft.DirectX
    Public Partial Class DirectXException
        Inherits Exception
        Public Sub New()
        End Sub
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
        Public Sub New(ByVal Message As String, ByVal Inner As Exception)
            MyBase.New(Message, Inner)
        End Sub
        Public ErrorCode As Integer
        Public ErrorString As String
    End Class
End Namespace
