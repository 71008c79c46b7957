' Drives a Direct3D device for the Blockanoidz engine: it creates or adopts a window, builds the
' device, a unit textured plane mesh and a vertex declaration, then draws menus, the console and
' the per-frame FPS text on that device. A stack of RenderMode values orders the calls:
' BeginRender opens a frame, RenderScene, BeginRenderingMenu/RenderMenu/EndRenderingMenu and
' BeginRenderingConsole/EndRenderingConsole run only on top of it, and EndRender closes it. Device
' resources are built in DoInit and released in DoCleanUp, and the engine's ControlChanged event
' runs both. Textures are loaded on demand into one cache that material events and device resizes
' keep filled.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DXTools
Imports xCoreEngine
Imports Blockanoidz
Imports System.Diagnostics.FileVersionInfo
Imports System.Reflection.Assembly
Imports MelleNor
Imports xFrippery
Imports System.IO
Imports System.ComponentModel
Imports lanlaFen

''' <summary>
''' Renderer plugged into the engine through IRenderer, with the Initilize then frame calls then
''' Terminate or Dispose lifetime.
''' </summary>
Public Class DXRenderer : Implements IRenderer, IDisposable

    ''' <summary>
    ''' Vertex layout matching ZiderVertex.Format. The fields are declared in position, normal,
    ''' texture order so that the memory layout lines up with the declaration built from that format
    ''' in DoInit.
    ''' </summary>
    Friend Structure ZiderVertex
        Public Shared ReadOnly Format As VertexFormats = VertexFormats.Position + VertexFormats.Texture1 + VertexFormats.Normal
        Public Shared ReadOnly Property StrideSize() As Integer
            Get
                ' Eight Singles (three position, three normal, two texture) of four bytes each, so
                ' the stride is 32 bytes.
                Return 8 * SizeOf(GetType(Single))
            End Get
        End Property

        ''' <summary>
        ''' Any field a constructor does not set stays at zero, because this is a structure.
        ''' </summary>
        Public X, Y, Z As Single
        Public nX, nY, nZ As Single
        Public tU0, tV0 As Single

        ''' <summary>
        ''' Sets only the position. The normal and texture coordinates stay zero.
        ''' </summary>
        Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
            Me.X = X
            Me.Y = Y
            Me.Z = Z
        End Sub

        Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal u As Single, ByVal v As Single)
            Me.X = X
            Me.Y = Y
            Me.Z = Z
            tU0 = u
            tV0 = v

        End Sub

        Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal nX As Single, ByVal nY As Single, ByVal nZ As Single, ByVal u As Single, ByVal v As Single)
            Me.X = X
            Me.Y = Y
            Me.Z = Z
            Me.nX = nX
            Me.nY = nY
            Me.nZ = nZ
            tU0 = u
            tV0 = v
        End Sub

    End Structure

    ''' <summary>
    ''' Values pushed on mobjRenderMode. RenderingHasBegun is the frame base, and the other modes
    ''' sit on top of it while that part is drawn.
    ''' </summary>
    Public Enum RenderMode
        NotRendering = 0
        RenderingHasBegun
        RenderingMenu
        RenderingScene
        RenderingConsole
    End Enum

    Private Const MAIN_MENUFILE As String = "6B3EF5A8_3987_4c1c_A0DD_581D07598C2D_MainMenuFile"
    Private Const OPTIONS_MENUFILE As String = "8735DE0C_1727_4c2d_9CE2_19B67BC161BB_OptionsMenuFile"
    Private Const QUIT_MENUFILE As String = "80C61F0B_E68D_4307_866E_5CE5BB2D0953_QuitMenuFile"

    Private mblnIsInit As Boolean = False
    ''' <summary>
    ''' Fresh GUID strings serve as the name keys for this instance's graphics context and its plane
    ''' vertex buffer and mesh, so two renderers never share a key.
    ''' </summary>
    Private mstrGraphics As String = System.Guid.NewGuid.ToString
    Private mstrPlane1x1 As String = System.Guid.NewGuid.ToString
    Private mobjTextures As TextureDictionary
    Private mintTargetFPS As Integer = 60
    Private mlngLastSceneRender As Long = 0
    Private mlngLastRenderTime As Long = 0
    Private mobjRenderSW As Diagnostics.Stopwatch
    Private mobjFPSCounter As FPSCounter
    Private WithEvents mobjDevice As Device = Nothing
    ''' <summary>
    ''' Holds RenderingHasBegun at the bottom during a frame and at most one sub-mode above it.
    ''' Every Begin/End/Render method checks Peek first, so BeginRender must have run, because Peek
    ''' on an empty Stack throws InvalidOperationException.
    ''' </summary>
    Private mobjRenderMode As New Stack(Of RenderMode)
    Private mobjVertexDeclaration As VertexDeclaration
    Private WithEvents mobjEngine As ZiderGameEngine

    Private mobjControl As System.Windows.Forms.Control
    Protected Friend WithEvents mobjGame As Blockanoidz.Blockanoidz
    Private WithEvents mobjVaribles As VaribleCollection
    ''' <summary>
    ''' True only while Terminate removes the three console colour settings.
    ''' mobjVaribles_BeforeRemove reads it to let those removals through.
    ''' </summary>
    Private mblnRemovingVaribles As Boolean = False

    Private WithEvents mobjTexturedMaterial As MaterialTextured

    Private WithEvents MaterialEvents As MaterialParametersDictionary
    Private mobjPlaneMesh As Plane1x1Mesh

    ''' <summary>
    ''' Decides whether SetupGUIRendering sets up fixed-function lights, and whether the End methods
    ''' turn light 0 off.
    ''' </summary>
    Private mblnSupportsShaders As Boolean = False
    Private mblnUseSoftware As Boolean = False

    Public ReadOnly Property LastSceneRenderTime() As Long
        Get
            Return mlngLastSceneRender
        End Get
    End Property
    Public ReadOnly Property LastRenderTime() As Long
        Get
            Return mlngLastRenderTime
        End Get
    End Property
    ''' <summary>
    ''' Closing the form built by CreateRenderForm stops the engine loop.
    ''' </summary>
    Private Sub FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        mobjEngine.StopRunning()
    End Sub
    ''' <summary>
    ''' Reads the counter that DoInit creates, so this needs DoInit to have run, and it fails again
    ''' once DoCleanUp has cleared the counter.
    ''' </summary>
    Public ReadOnly Property ActualFPS() As Integer
        Get

            Return mobjFPSCounter.FPS
        End Get
    End Property
    Public Property TargetFPS() As Integer
        Get
            Return mintTargetFPS
        End Get
        Set(ByVal Value As Integer)
            ' Values below 1 are clamped. For example, 0 or -5 both store 1.
            If Value < 1 Then Value = 1
            mintTargetFPS = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds every device-dependent resource for the engine's current control and does nothing
    ''' when there is no control. It is called only from mobjEngine_ControlChanged, after DoCleanUp
    ''' has released the previous set. Each failure is logged and thrown so that the handler can
    ''' report it.
    ''' </summary>
    Private Sub DoInit()
        If Not mobjEngine.Control Is Nothing Then
            'Initilize Graphics
            Dim Settings As GameSettings = mobjEngine.GameSettings
            If Settings.StartWindowed Then
                ' Windowed mode always starts at 640x480, whatever ScreenSize is set to.
                If Not DXTools.Graphics.InitGraphics(mstrGraphics, mobjEngine.Control, True, 640, 480) Then
                    Dim ex As New System.Exception(My.Resources.CouldNotInitWinMode)
                    My.Application.Log.WriteException(ex)
                    Throw ex
                End If
            Else
                Dim blnOK As Boolean
                Dim enuFormat As Format = Format.X8R8G8B8
                Do 'Loop until an available Screen format is found (X8R8G8B8 -> R8G8B8 -> X1R5G5B5 -> R5G6B5)
                    blnOK = GeneralHelpers.ModeAvailible(0, Settings.ScreenSize, enuFormat)
                    If blnOK Then
                        'try to initializer
                        blnOK = DXTools.Graphics.InitGraphics(mstrGraphics, mobjEngine.Control, False, Settings.ScreenWidth, Settings.ScreenHeight, enuFormat)
                        If blnOK Then Exit Do
                    End If
                    Select Case enuFormat
                        Case Format.X8R8G8B8
                            enuFormat = Format.R8G8B8
                        Case Format.R8G8B8
                            enuFormat = Format.X1R5G5B5
                        Case Format.X1R5G5B5
                            enuFormat = Format.R5G6B5
                        Case Else
                            Dim ex As New System.Exception(My.Resources.CouldNotInitFullScreenMode)
                            My.Application.Log.WriteException(ex)
                            Throw ex
                    End Select
                    ' Forces another pass. The loop ends only through Exit Do on a successful
                    ' init, or through the throw once R5G6B5 has also failed, so at most four
                    ' formats are tried.
                    blnOK = True
                Loop Until Not blnOK
            End If

            'Initilize Materials
            DXTools.Graphics.SetCurrentDevice(mstrGraphics)
            mobjDevice = DXTools.Graphics.GetCurrentD3DDevice

            'Default Render Font
            EnsureFontExists(My.Settings.DefaultRenderFont)

            'Initilize Textures
            mobjTextures = New TextureDictionary

            'Initilize Console
            mobjEngine.Console.LineHeight = My.Settings.DefaultRenderFont.Height + 2
            ' The FPS counter takes the engine's tick frequency, and RenderScene feeds it engine
            ' system times in the same units.
            mobjRenderSW = New System.Diagnostics.Stopwatch()
            mobjFPSCounter = New FPSCounter(mobjEngine.GetSystemTimeFrequency())

            'Initilize Meshes
            Dim P1 As New Microsoft.DirectX.Direct3D.CustomVertex.PositionTextured(0F, 0F, 0F, 0F, 0F)
            Dim P2 As New Microsoft.DirectX.Direct3D.CustomVertex.PositionTextured(1F, 0F, 0F, 1F, 0F)
            Dim P3 As New Microsoft.DirectX.Direct3D.CustomVertex.PositionTextured(1F, 1F, 0F, 1F, 1F)
            Dim P4 As New Microsoft.DirectX.Direct3D.CustomVertex.PositionTextured(0F, 1F, 0F, 0F, 1F)
            ' A unit square in the z=0 plane whose texture coordinates equal its x,y. Drawn as a
            ' triangle fan it forms triangles 0-1-2 and 0-2-3. DrawScreenMesh scales it to any
            ' rectangle.
            Dim MeshPoints() As CustomVertex.PositionTextured = New CustomVertex.PositionTextured() {P1, P2, P3, P4}
            If Not VertexBuffers.CreateVertexBuffer(mstrPlane1x1, MeshPoints(0).GetType, MeshPoints, Usage.None, Pool.Default, PrimitiveType.TriangleFan) Then
                Dim ex As New System.Exception(My.Resources.CouldNotCreateVertexBuffer)
                My.Application.Log.WriteException(ex)
                Throw ex
            End If
            mobjPlaneMesh = New Plane1x1Mesh(mstrGraphics, mstrPlane1x1)
            ' A rebuild for a new control replaces the plane mesh of the last build.
            If mobjGame.Meshes.ContainsKey(mstrPlane1x1) Then mobjGame.Meshes.Remove(mstrPlane1x1)
            mobjGame.Meshes.Add(mobjPlaneMesh.Filename, mstrPlane1x1, mobjPlaneMesh)

            'Vertex declaration
            Dim elements() As VertexElement
            ' The declaration comes from ZiderVertex.Format, and mobjDevice_DeviceReset and
            ' BeginRender put it on the device again later.
            elements = VertexInformation.DeclaratorFromFormat(ZiderVertex.Format)
            mobjVertexDeclaration = New VertexDeclaration(mobjDevice, elements)

            'Other
            mobjEngine.Console.RenderConsoleMethod = AddressOf DoRenderConsole
            DXTools.Lights.EnableLighting(mstrGraphics, True)
            ' Called directly so the render states it sets also apply to a freshly created device,
            ' not only after a reset.
            mobjDevice_DeviceReset(Me, Nothing)
            ' A rebuild for a new control gives the material the new device.
            If mobjTexturedMaterial IsNot Nothing Then mobjTexturedMaterial.Device = mobjDevice : mobjTexturedMaterial.Recreate()
        End If
    End Sub

    Private Sub DrawScreenMesh(ByVal Name As String, ByVal Rect As RectangleF)
        DrawScreenMesh(Name, Rect.X, Rect.Y, Rect.Width, Rect.Height)
    End Sub
    ''' <summary>
    ''' Scales the unit plane and then translates it, so a corner (u,v) lands at (X+u*Width,
    ''' Y+v*Height). For example, X=10, Y=20, Width=200, Height=50 puts the far corner (1,1) at
    ''' (210,70).
    ''' </summary>
    Private Sub DrawScreenMesh(ByVal Name As String, ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single)
        Dim mtxWorld As Matrix = Matrix.Identity()
        mtxWorld.Multiply(Matrix.Scaling(Width, Height, 1))
        mtxWorld.Multiply(Matrix.Translation(X, Y, 0))
        mobjDevice.Transform.World = mtxWorld
        DrawMesh(Name)
    End Sub
    ''' <summary>
    ''' Draws a registered mesh with its material's parameters applied to the shared textured
    ''' material. It returns without drawing when the mesh is unknown, its material name is empty,
    ''' or no such material is in the game.
    ''' </summary>
    Private Sub DrawMesh(ByVal Name As String)
        Dim M As IMesh = Nothing
        If mobjGame.Meshes.TryGetValue(Name, M) Then
            If M.Material = String.Empty Then Exit Sub
            Dim P As MaterialParameters = Nothing
            If mobjGame.Materials.TryGetValue(M.Material, P) Then
                P.Apply(mobjTexturedMaterial)
                mobjTexturedMaterial.Render(Name)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the game's own window only when no control exists yet. Windowed games get a sizable
    ''' border, and full-screen games get a borderless form with no title or control box.
    ''' </summary>
    Private Sub CreateRenderForm()
        If mobjControl Is Nothing Then
            Dim Settings As GameSettings = mobjEngine.GameSettings
            Dim frmRender As New Form
            frmRender.FormBorderStyle = CInt(IIf(Settings.StartWindowed, FormBorderStyle.Sizable, FormBorderStyle.None))
            ' The border and title overhead is added so the client area equals ScreenSize. For
            ' example, 640x480 with 16x39 of overhead gives a 656x519 form.
            frmRender.Size = Settings.ScreenSize + (frmRender.Size - frmRender.ClientSize)
            frmRender.Text = Settings.GameTitle
            frmRender.StartPosition = FormStartPosition.CenterScreen
            If frmRender.FormBorderStyle = FormBorderStyle.None Then
                frmRender.Text = ""
                frmRender.MinimizeBox = False
                frmRender.ControlBox = False
                frmRender.MaximizeBox = False
            End If
            AddHandler frmRender.FormClosing, AddressOf FormClosing
            frmRender.Show()
            mobjControl = frmRender
        End If
    End Sub
    ''' <summary>
    ''' Does nothing a second time while initialized. It rejects a null engine or a game that is not
    ''' Blockanoidz, registers the console colour settings, creates the window and the textured
    ''' material, and hooks material events.
    ''' </summary>
    Public Sub Initilize(ByVal Engine As ZiderGameEngine) Implements IRenderer.Initilize
        If mblnIsInit Then Return

        If Engine Is Nothing Then
            Throw New System.ArgumentNullException("Engine")
        Else
            mobjEngine = Engine
            If TypeOf mobjEngine.Game Is Blockanoidz.Blockanoidz Then
                mobjGame = DirectCast(mobjEngine.Game, Blockanoidz.Blockanoidz)
            Else
                Dim ex As New InvalidGamePackException
                My.Application.Log.WriteException(ex)
                Throw ex
            End If

            mobjRenderMode = New Stack(Of RenderMode)

            'initilize variables array
            mobjVaribles = mobjEngine.GameSettings.AdditionalSettings

            With mobjEngine.GameSettings
                ' These three settings feed DoRenderConsole's colours. Until Terminate,
                ' mobjVaribles_BeforeRemove blocks their removal. The background alpha of 64 makes
                ' the console about one quarter opaque.
                .AdditionalSettings.Add(My.Resources.ConsoleBackgroundColor, Color.FromArgb(64, 0, 200, 0))
                .AdditionalSettings.Add(My.Resources.ConsoleBorderColor, Color.Green)
                .AdditionalSettings.Add(My.Resources.ConsoleFontColor, Color.White)
            End With

            CreateRenderForm()
            ' The device itself is built in DoInit, which runs only from the ControlChanged
            ' handler. DoInit also hands the device to this material when the material already
            ' exists.
            mobjEngine.Control = mobjControl
            mblnSupportsShaders = DXTools.General.SupportsShaders(DeviceType.Hardware, 0)
            mobjTexturedMaterial = New MaterialTextured(mobjDevice, mblnSupportsShaders)

            'Initilize Materials
            MaterialEvents = mobjGame.Materials

            ' This is set last.
            mblnIsInit = True
        End If
    End Sub
    Public ReadOnly Property IsInitilized() As Boolean Implements IRenderer.IsInitilized
        Get
            Return mblnIsInit
        End Get
    End Property


    ''' <summary>
    ''' Draws a control and then its children recursively. With the depth test off, later draws
    ''' cover earlier ones, so children appear over their parent. An invisible control hides its
    ''' whole subtree, because the return comes before the children loop.
    ''' </summary>
    Private Sub DrawControl(ByVal Ctrl As xFrippery.Control)
        If Not Ctrl.Visible Then Exit Sub
        Dim P As PointF = Ctrl.PointToScreen(New PointF)
        ' The shared plane mesh takes each control's material in turn, and DrawMesh then looks
        ' that material up by name.
        mobjPlaneMesh.Material = Ctrl.Material
        DrawScreenMesh(mstrPlane1x1, P.X, P.Y, Ctrl.Width, Ctrl.Height)
        DrawControlText(Ctrl)
        For intI As Integer = 0 To Ctrl.Children.Count - 1
            DrawControl(Ctrl.Children(intI))
        Next
    End Sub
    ''' <summary>
    ''' Draws a control's text only when it has a font and non-empty text. It maps each of the nine
    ''' ContentAlignment values to matching vertical and horizontal DrawTextFormat flags, starting
    ''' from zero.
    ''' </summary>
    Private Sub DrawControlText(ByVal Ctrl As xFrippery.Control)
        If Not Ctrl.Font Is Nothing AndAlso Ctrl.Text <> String.Empty Then
            Dim intFormat As DrawTextFormat
            Select Case Ctrl.TextAlignment
                Case ContentAlignment.BottomCenter
                    intFormat = intFormat Or DrawTextFormat.Bottom Or DrawTextFormat.HorizontalCenter
                Case ContentAlignment.BottomLeft
                    intFormat = intFormat Or DrawTextFormat.Bottom Or DrawTextFormat.Left
                Case ContentAlignment.BottomRight
                    intFormat = intFormat Or DrawTextFormat.Bottom Or DrawTextFormat.Right
                Case ContentAlignment.MiddleCenter
                    intFormat = intFormat Or DrawTextFormat.VerticalCenter Or DrawTextFormat.HorizontalCenter
                Case ContentAlignment.MiddleLeft
                    intFormat = intFormat Or DrawTextFormat.VerticalCenter Or DrawTextFormat.Left
                Case ContentAlignment.MiddleRight
                    intFormat = intFormat Or DrawTextFormat.VerticalCenter Or DrawTextFormat.Right
                Case ContentAlignment.TopCenter
                    intFormat = intFormat Or DrawTextFormat.Top Or DrawTextFormat.HorizontalCenter
                Case ContentAlignment.TopLeft
                    intFormat = intFormat Or DrawTextFormat.Top Or DrawTextFormat.Left
                Case ContentAlignment.TopRight
                    intFormat = intFormat Or DrawTextFormat.Top Or DrawTextFormat.Right
            End Select

            Dim RectScreenPos As RectangleF = Ctrl.Bounds
            Dim TL As PointF = Ctrl.PointToScreen(New PointF)
            Dim BR As PointF = Ctrl.PointToScreen(New PointF(Ctrl.Width, Ctrl.Height))
            ' CInt rounds half to even, so a corner at 10.5 becomes 10 and one at 11.5 becomes 12.
            Dim R As System.Drawing.Rectangle = Rectangle.FromLTRB(CInt(TL.X), CInt(TL.Y), CInt(BR.X), CInt(BR.Y))
            EnsureFontExists(Ctrl.Font)
            ' The scissor is narrowed to the control's rectangle so text is clipped to it. The
            ' rectangle stays in force until something sets the scissor again.
            DXTools.Graphics.SetScissorRectangle(mstrGraphics, R)
            DrawingHelpers.DrawText(FontKey(Ctrl.Font), Ctrl.Text, R, intFormat, Ctrl.TextColor)
        End If
    End Sub
    ''' <summary>
    ''' Uses the same scale-then-translate world transform as DrawScreenMesh, but draws a named
    ''' vertex buffer directly, with no material lookup.
    ''' </summary>
    Private Sub DrawVB(ByVal Name As String, ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single)
        Dim mtxWorld As Matrix = Matrix.Identity
        mtxWorld.Multiply(Matrix.Scaling(Width, Height, 1))
        mtxWorld.Multiply(Matrix.Translation(X, Y, 0))
        mobjDevice.Transform.World = mtxWorld
        DrawingHelpers.DrawVertexBuffer(Name)
    End Sub

    ''' <summary>
    ''' Render states do not survive a Direct3D device reset, so this runs after each reset and from
    ''' DoInit. It turns off texture transforms on every blend stage the device reports, enables
    ''' depth testing and sets alpha blending.
    ''' </summary>
    Private Sub mobjDevice_DeviceReset(ByVal sender As Object, ByVal e As System.EventArgs) Handles mobjDevice.DeviceReset
        With mobjDevice
            Dim i As Integer
            For i = 0 To mobjDevice.DeviceCaps.MaxTextureBlendStages - 1
                .TextureState(i).TextureTransform = TextureTransform.Disable
            Next

            .RenderState.ZBufferEnable = True
            .RenderState.CullMode = Cull.CounterClockwise
            .RenderState.FillMode = FillMode.Solid
            ' Standard transparency, where the result is src*a + dst*(1-a). With the console's
            ' alpha of 64/255, about 25% of the console colour is mixed over the scene.
            .RenderState.AlphaBlendEnable = True
            .RenderState.SourceBlend = Blend.SourceAlpha
            .RenderState.DestinationBlend = Blend.InvSourceAlpha

            'Set up vars
            .VertexDeclaration = mobjVertexDeclaration
            .VertexFormat = DXRenderer.ZiderVertex.Format
        End With
    End Sub
    Private Sub mobjDevice_DeviceResizing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mobjDevice.DeviceResizing
        RecreateTextures()
    End Sub
    ''' <summary>
    ''' Runs when the device resizes. It disposes every cached texture and reloads each one by name
    ''' through CacheTexture. A texture whose file has gone is dropped from the cache, because
    ''' CacheTexture then adds nothing.
    ''' </summary>
    Private Sub RecreateTextures()
        If mobjTextures.Count = 0 Then Exit Sub
        For Each T As BaseTexture In mobjTextures.Values
            If T IsNot Nothing Then T.Dispose()
        Next

        ' The keys are copied out first because Clear empties the key collection, and CacheTexture
        ' adds entries back while the loop runs.
        Dim F(mobjTextures.Keys.Count - 1) As String
        mobjTextures.Keys.CopyTo(F, 0)
        mobjTextures.Clear()
        For Each strTexture As String In F
            If Not CacheTexture(strTexture, Nothing) Then
                'ignore and forget
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets up fixed-function lighting for GUI drawing only when shaders are not supported. Light 0
    ''' is white and directional, starting at z=-10 and shining along +z toward the z=0 plane where
    ''' GUI quads lie.
    ''' </summary>
    Private Sub SetupGUIRendering()
        If Not mblnSupportsShaders Then
            DXTools.Lights.EnableLighting(mstrGraphics, False)

            mobjDevice.Lights(0).FromLight(LightHelpers.CreateDirectionalLight(0, 0, -10, 0, 0, 1, Color.White))
            mobjDevice.Lights(0).Range = 1000
            mobjDevice.Lights(0).Enabled = True
            mobjDevice.Lights(0).Update()

            'Turn off other lights
            Dim I As Integer
            ' Every other light slot the device reports is disabled, so only light 0 and the gray
            ' ambient light act on GUI quads.
            For I = 1 To mobjDevice.DeviceCaps.MaxActiveLights - 1
                mobjDevice.Lights(I).Enabled = False
                mobjDevice.Lights(I).Update()
            Next

            'Turn on ambient light
            With mobjDevice.RenderState
                .Ambient = Color.Gray
            End With
        End If
    End Sub
    ''' <summary>
    ''' Allowed only directly inside an open frame. It pushes the menu mode, sets a projection from
    ''' the client rectangle and turns depth testing off before GUI drawing.
    ''' </summary>
    Public Sub BeginRenderingMenu() Implements IRenderer.BeginRenderingMenu
        If mobjRenderMode.Peek <> RenderMode.RenderingHasBegun Then
            Exit Sub
        End If
        mobjRenderMode.Push(RenderMode.RenderingMenu)

        'alter projection matrix for menu rendering
        GraphicsHelpers.SetProjectionMatrix(mstrGraphics, mobjEngine.Control.ClientRectangle, 0, 10000)

        'Set ZBuffer state here (gui is all in z=0 plane so depth testing is unnecessary)
        DXTools.Graphics.EnableZBuffer(mstrGraphics, False)
        SetupGUIRendering()
    End Sub
    ''' <summary>
    ''' Undoes BeginRenderingMenu when the menu mode is on top. It puts the scissor back to the full
    ''' client area, because RenderMenu and DrawControlText narrowed it.
    ''' </summary>
    Public Sub EndRenderingMenu() Implements IRenderer.EndRenderingMenu
        If mobjRenderMode.Peek <> RenderMode.RenderingMenu Then
            Exit Sub
        End If
        DXTools.Graphics.EnableZBuffer(True)
        If mblnSupportsShaders Then mobjDevice.Lights(0).Enabled = False
        DXTools.Graphics.SetScissorRectangle(mstrGraphics, mobjEngine.Control.ClientRectangle)

        mobjRenderMode.Pop()
    End Sub
    ''' <summary>
    ''' Draws only between BeginRenderingMenu and EndRenderingMenu. It clips to the menu container's
    ''' bounds and then draws the container tree.
    ''' </summary>
    Public Sub RenderMenu(ByVal Menu As MelleNor.Menu) Implements IRenderer.RenderMenu
        If mobjRenderMode.Peek <> RenderMode.RenderingMenu Then
            Exit Sub
        End If
        DXTools.Graphics.SetScissorRectangle(mstrGraphics, Menu.ContainerControl.Bounds)
        DrawControl(Menu.ContainerControl)
    End Sub
    ''' <summary>
    ''' Opens a frame only when initialized and when no frame is open (an empty stack), so a
    ''' repeated call before EndRender is ignored.
    ''' </summary>
    Public Sub BeginRender() Implements IRenderer.BeginRender
        If mblnIsInit = False Then Exit Sub
        If mobjRenderMode.Count <> 0 Then Exit Sub
        mobjRenderMode.Push(RenderMode.RenderingHasBegun)

        ' Declaration and format are set again each frame because drawing through other helpers
        ' may change them.
        mobjDevice.VertexDeclaration = mobjVertexDeclaration
        mobjDevice.VertexFormat = DXRenderer.ZiderVertex.Format
        DXTools.Graphics.BeginScene(mstrGraphics, True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
    End Sub
    ''' <summary>
    ''' Closes the frame only when no sub-mode is left open. It draws the current FPS at (10,10) in
    ''' the default font before ending the scene.
    ''' </summary>
    Public Sub EndRender() Implements IRenderer.EndRender

        If mobjRenderMode.Peek <> RenderMode.RenderingHasBegun Then
            Exit Sub
        End If

        DrawingHelpers.DrawText(FontKey(My.Settings.DefaultRenderFont), mobjFPSCounter.FPS.ToString, 10, 10, DrawTextFormat.NoClip, Color.White)

        DXTools.Graphics.EndScene(mstrGraphics, True, Filter.Point, -1)
        ' Leaves the stack empty, which BeginRender requires before the next frame.
        mobjRenderMode.Clear()
    End Sub
    ''' <summary>
    ''' Runs only directly inside an open frame. LastRenderTime is in Stopwatch ticks, while
    ''' LastSceneRenderTime is in engine system time units.
    ''' </summary>
    Public Sub RenderScene() Implements IRenderer.RenderScene
        If mobjRenderMode.Peek <> RenderMode.RenderingHasBegun Then
            Exit Sub
        End If
        mobjRenderMode.Push(RenderMode.RenderingScene)

        'Update timing information
        mobjRenderSW.Reset()
        mobjRenderSW.Start()

        'Stop timing information
        mobjRenderSW.Stop()
        mlngLastRenderTime = mobjRenderSW.ElapsedTicks
        mlngLastSceneRender = mobjEngine.GetSystemTime()
        ' The counter is updated once per RenderScene call, so FPS counts scene renders.
        mobjFPSCounter.Update(mlngLastSceneRender)

        mobjRenderMode.Pop()

    End Sub

    ''' <summary>
    ''' Releases everything DoInit built, in any state. It runs before the first DoInit too, so each
    ''' member is checked for Nothing before use. The shared registries drop the plane mesh, the
    ''' default font, the plane vertex buffer and the graphics context by their keys.
    ''' </summary>
    Private Sub DoCleanUp()
        If Not mobjEngine Is Nothing Then mobjEngine.Console.RenderConsoleMethod = Nothing
        mobjRenderSW = Nothing
        mobjFPSCounter = Nothing
        If Not mobjTextures Is Nothing Then mobjTextures.Dispose()
        mobjTextures = Nothing

        mobjVertexDeclaration = Nothing

        mobjPlaneMesh = Nothing

        Meshes.RemoveMesh(mstrPlane1x1)
        Fonts.RemoveFont(FontKey(My.Settings.DefaultRenderFont), True)
        VertexBuffers.RemoveVertexBuffer(mstrPlane1x1, True)
        DXTools.Graphics.ShutdownGraphics(mstrGraphics, True)
        If Not mobjDevice Is Nothing Then mobjDevice.Dispose()
        mobjDevice = Nothing
        mobjRenderMode.Clear()
    End Sub
    ''' <summary>
    ''' Does nothing after Dispose or when not initialized. Otherwise it releases device resources,
    ''' removes the console settings and clears mblnIsInit, so Initilize can run again.
    ''' </summary>
    Public Sub Terminate() Implements IRenderer.Terminate
        If Not disposedValue Then
            If mblnIsInit Then
                DoCleanUp()
                ' Clearing the WithEvents field unhooks the material-added handler.
                MaterialEvents = Nothing
                With mobjEngine.GameSettings
                    ' Raising the flag lets mobjVaribles_BeforeRemove allow these three removals,
                    ' which it cancels at any other time.
                    mblnRemovingVaribles = True
                    .AdditionalSettings.Remove(My.Resources.ConsoleBackgroundColor)
                    .AdditionalSettings.Remove(My.Resources.ConsoleBorderColor)
                    .AdditionalSettings.Remove(My.Resources.ConsoleFontColor)
                    mblnRemovingVaribles = False
                End With
                mobjTexturedMaterial.Dispose()
                mobjTexturedMaterial = Nothing
                mobjGame = Nothing
                mblnIsInit = False
            End If
        End If
    End Sub
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Terminate runs before disposedValue is set, because Terminate itself returns early once
        ' that flag is True. The render mode stack is then set to Nothing, so no frame methods can
        ' be used afterward.
        If Not Me.disposedValue Then
            If disposing Then
                Terminate()
                mobjRenderMode.Clear()
                mobjRenderMode = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the device for a new control. A Nothing control only clears the field and leaves
    ''' the existing resources alone. An init failure is shown to the user and stops the engine
    ''' instead of propagating.
    ''' </summary>
    Private Sub mobjEngine_ControlChanged(ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control) Handles mobjEngine.ControlChanged
        mobjControl = Nothing
        mobjControl = NewValue
        If Not mobjControl Is Nothing Then
            DoCleanUp()
            Try
                If Not mobjControl Is Nothing Then DoInit()
            Catch ex As System.Exception
                mobjEngine.ShowError(ex.Message, MessageBoxIcon.Error)
                mobjEngine.StopRunning()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Creates a font in the shared registry once per FontKey, so later calls with an equal font
    ''' reuse it.
    ''' </summary>
    Private Sub EnsureFontExists(ByVal F As System.Drawing.Font)
        If Not Fonts.FontExists(FontKey(F)) Then
            Fonts.CreateFont(FontKey(F), F, False, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Fonts are keyed by Font.ToString and the style, which ToString leaves out, so Font objects
    ''' with equal descriptions and style share one entry.
    ''' </summary>
    Private Shared Function FontKey(ByVal F As System.Drawing.Font) As String
        Return F.ToString & F.Style.ToString
    End Function
    ''' <summary>
    ''' Same setup as BeginRenderingMenu, but pushes the console mode.
    ''' </summary>
    Public Sub BeginRenderingConsole() Implements IRenderer.BeginRenderingConsole
        If mobjRenderMode.Peek <> RenderMode.RenderingHasBegun Then
            Exit Sub
        End If
        mobjRenderMode.Push(RenderMode.RenderingConsole)
        GraphicsHelpers.SetProjectionMatrix(mstrGraphics, mobjEngine.Control.ClientRectangle, 0, 10000)
        DXTools.Graphics.EnableZBuffer(mstrGraphics, False)
        SetupGUIRendering()
    End Sub

    ''' <summary>
    ''' Unlike EndRenderingMenu, this leaves the scissor rectangle as it is.
    ''' </summary>
    Public Sub EndRenderingConsole() Implements IRenderer.EndRenderingConsole
        If mobjRenderMode.Peek <> RenderMode.RenderingConsole Then
            Exit Sub
        End If
        DXTools.Graphics.EnableZBuffer(mstrGraphics, True)
        If mblnSupportsShaders Then mobjDevice.Lights(0).Enabled = False
        mobjRenderMode.Pop()
    End Sub
    ''' <summary>
    ''' Registered in DoInit as the console's RenderConsoleMethod. It draws a translucent box across
    ''' the top CurrentConsolePercentage of the client area, with a border, an entry line with a
    ''' blinking cursor, and earlier entries stacked upward.
    ''' </summary>
    Private Sub DoRenderConsole()
        Static lngToggleCounterPrevious As Long
        Static blnCursorVisible As Boolean
        Dim lngTime As Long = mobjEngine.GetSystemTime()
        Dim lngInterval As Long = mobjEngine.GetSystemTimeFrequency()
        ' The static state toggles the cursor once more than half of GetSystemTimeFrequency ticks
        ' have passed. For example, with frequency 1000 it flips after more than 500 ticks.
        If lngTime > lngToggleCounterPrevious + lngInterval \ 2 Then
            blnCursorVisible = Not blnCursorVisible
            lngToggleCounterPrevious = lngTime
        End If

        Dim objControl As System.Windows.Forms.Control = mobjEngine.Control

        Dim R As System.Drawing.Rectangle = objControl.ClientRectangle
        ' Top 0 and bottom R.Bottom make the y axis point down, so world units equal client pixels
        ' with (0,0) at the top left.
        mobjDevice.Transform.Projection = Matrix.OrthoOffCenterLH(0, R.Right, R.Bottom, 0, 1.0F, 10000.0F)
        mobjDevice.Transform.World = Matrix.Identity
        Dim sngMaxY, sngYConsole As Single
        Dim _
        intBackFontColor, _
        intBackColor, _
        intBorderColor As Color
        sngMaxY = objControl.ClientSize.Height * (mobjEngine.Console.MaxConsolePercentage / 100)
        ' For example, a height of 480 at 50% gives a 240-pixel console. With a LineHeight of 15,
        ' the entry line is drawn at y=225.
        sngYConsole = objControl.ClientSize.Height * (mobjEngine.Console.CurrentConsolePercentage / 100)
        Dim intCurrentY As Integer = CType(sngYConsole - mobjEngine.Console.LineHeight, Integer)
        Dim rctTotalBox As New RectangleF(0F, 0F, objControl.ClientSize.Width - 1, sngYConsole - 1)
        mobjVaribles.GetValue(My.Resources.ConsoleFontColor, intBackFontColor)
        mobjVaribles.GetValue(My.Resources.ConsoleBorderColor, intBorderColor)
        mobjVaribles.GetValue(My.Resources.ConsoleBackgroundColor, intBackColor)

        mobjVaribles.GetValue(My.Resources.ConsoleBackgroundColor, intBackColor)
        Materials.ApplyMaterial(mstrGraphics, intBackColor)
        DrawScreenMesh(mstrPlane1x1, 0F, 0F, objControl.ClientSize.Width - 1, sngYConsole - 1)
        DrawingHelpers.BeginLineDrawing()
        DrawingHelpers.DrawRectangle(rctTotalBox, intBorderColor)
        ' Separator line one LineHeight above the box bottom, which divides the entry line from
        ' the history. For example, a box bottom of 239 puts it at y=224.
        DrawingHelpers.DrawLine(rctTotalBox.Left, rctTotalBox.Bottom - mobjEngine.Console.LineHeight, rctTotalBox.Width, rctTotalBox.Bottom - mobjEngine.Console.LineHeight, intBorderColor)
        DrawingHelpers.EndLineDrawing()
        Dim strBackFont As String = FontKey(My.Settings.DefaultRenderFont)
        If blnCursorVisible Then
            DrawingHelpers.DrawText(strBackFont, mobjEngine.Console.Entryline & "_", 2, intCurrentY, intBackFontColor)
        Else
            DrawingHelpers.DrawText(strBackFont, mobjEngine.Console.Entryline, 2, intCurrentY, intBackFontColor)
        End If

        ' Entries are drawn upward from just above the entry line, and drawing stops once y
        ' reaches -LineHeight or less. For example, at 15 per line this gives 210, 195, and so on.
        intCurrentY -= mobjEngine.Console.LineHeight
        For Each strLine As String In mobjEngine.Console.Entries
            If intCurrentY > -mobjEngine.Console.LineHeight Then
                DrawingHelpers.DrawText(strBackFont, strLine, 2, intCurrentY, intBackFontColor)
                intCurrentY -= mobjEngine.Console.LineHeight
            Else
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hands control to the engine console, whose render method was set to DoRenderConsole in
    ''' DoInit.
    ''' </summary>
    Public Sub RenderConsole() Implements IRenderer.RenderConsole
        mobjEngine.Console.Render()
    End Sub
    ''' <summary>
    ''' Cancels removal of the three console colour settings unless Terminate is removing them.
    ''' Every other setting is unaffected.
    ''' </summary>
    Private Sub mobjVaribles_BeforeRemove(ByRef Cancel As Boolean, ByVal Name As String) Handles mobjVaribles.BeforeRemove
        Select Case Name
            Case My.Resources.ConsoleFontColor, _
                    My.Resources.ConsoleBorderColor, _
                    My.Resources.ConsoleBackgroundColor
                Cancel = Not mblnRemovingVaribles
        End Select
    End Sub

    Public ReadOnly Property Description() As String Implements IRenderer.Description
        Get
            Return My.Resources.RendererDescription
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements IRenderer.Name
        Get
            Return My.Resources.RendererName
        End Get
    End Property

    Public ReadOnly Property UniqueID() As String Implements IRenderer.UniqueID
        Get
            Return My.Resources.RendererID
        End Get
    End Property
    ''' <summary>
    ''' Like ActualFPS, this needs the counter created in DoInit.
    ''' </summary>
    Public ReadOnly Property FPS() As Integer Implements IRenderer.FPS
        Get
            Return mobjFPSCounter.FPS
        End Get
    End Property
    ''' <summary>
    ''' Resolves the new texture name through the cache, loading it if needed. When CacheTexture
    ''' returns False the previous TextureReference is kept.
    ''' </summary>
    Private Sub mobjTexturedMaterial_TextureChanged(ByVal OldValue As String, ByVal NewValue As String) Handles mobjTexturedMaterial.TextureChanged
        Dim T As BaseTexture = Nothing
        If CacheTexture(NewValue, T) Then
            mobjTexturedMaterial.TextureReference = T
        End If
    End Sub
    ''' <summary>
    ''' Loads the texture of each textured material when it is added, so drawing does not wait on
    ''' the file later.
    ''' </summary>
    Private Sub MaterialEvents_AfterAdded(ByVal sender As Object, ByVal e As KeyValueSourceEventArgs(Of String, MaterialParameters, String)) Handles MaterialEvents.AfterAdded
        If TypeOf e.Value Is MaterialTexturedParameters Then
            With DirectCast(e.Value, MaterialTexturedParameters)
                CacheTexture(.Texture, Nothing)
            End With
        End If
    End Sub
    ''' <summary>
    ''' Returns the cached texture in Tex, or loads and caches it. It returns False for an empty
    ''' name, or when the user answers Yes to stop the engine, because Return Nothing in a Boolean
    ''' function yields False. A missing file answered No returns True, leaves Tex unchanged and
    ''' caches nothing, so the error appears again on the next request.
    ''' </summary>
    Private Function CacheTexture(ByVal Filename As String, ByRef Tex As BaseTexture) As Boolean
        ' Keys are trimmed and the cache ignores case, so "Tex.PNG " and "tex.png" share one entry.
        ' The file is opened under the path as given.
        Filename = Filename.Trim
        Dim ContainsTexture As Boolean = mobjTextures.ContainsKey(Filename)
        Dim strMsg As String
        If Filename <> String.Empty AndAlso Not ContainsTexture Then
            If Not File.Exists(Filename) Then
                strMsg = My.Resources.FileNotFoundDescription & Space(1)
                strMsg &= My.Resources.TextureDidNotLoad & Space(1)
                strMsg &= My.Resources.FilenameWas.Replace(My.Resources.StringReplacer, Filename) & Space(1)
                My.Application.Log.WriteEntry(strMsg, TraceEventType.Error)
                ' The dialog asks Yes or No. Yes stops the engine, and No carries on without the
                ' texture.
                If mobjEngine.ShowError(strMsg, MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                    mobjEngine.StopRunning()
                    Return Nothing
                End If
            Else
                Tex = Textures.LoadTexture(mobjDevice, Filename)
                If Tex Is Nothing Then
                    strMsg = My.Resources.TextureDidNotLoad & Space(1)
                    strMsg &= My.Resources.FilenameWas.Replace(My.Resources.StringReplacer, Filename) & Space(1)
                    My.Application.Log.WriteEntry(strMsg, TraceEventType.Error)
                    If mobjEngine.ShowError(strMsg, MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                        mobjEngine.StopRunning()
                        Return Nothing
                    End If
                End If
                ' When loading failed and the user chose to continue, Nothing is stored under the
                ' name. Later lookups then return Nothing without retrying, and RecreateTextures
                ' skips that entry when disposing.
                mobjTextures.Add(Filename, Tex)
            End If
        ElseIf ContainsTexture Then
            ' A cached name returns its stored texture without touching the file system.
            Tex = mobjTextures.Item(Filename)
        Else
            Return False
        End If
        Return True
    End Function

End Class
