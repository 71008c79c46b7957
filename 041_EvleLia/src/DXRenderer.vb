' Draws a game through Direct3D for the engine, covering its window, its menus, an in-game console
' and a frames-per-second readout. Initilize opens a window and hands it to the engine, and the
' engine's ControlChanged event then runs DoInit to build the device, font, unit quad and material
' system. Each frame runs BeginRender, then any of the scene, menu or console phases, then
' EndRender. A stack of RenderMode values sits under these calls, and each call checks the top of
' the stack before it acts. Menu controls are drawn when the material system raises its
' fixed-function pass event, which scales one shared quad to each control. On a device resize the
' materials and textures are thrown away, and they load again the next time they are needed.
Imports Microsoft

Public Class DXRenderer
	Implements MelleNor.IRender
	Implements IDisposable

	Public Enum RenderMode
		NotRendering
		RenderingHasBegun
		RenderingMenu
		RenderingScene
		RenderingConsole
	End Enum

	''' <summary>
	''' The values are separate bits, and they tag where each cached texture came from; textures
	''' loaded by path are tagged File.
	''' </summary>
	Public Enum ResourceOrigin
		File = 1
		Stream = 2
		ZipFile = 4
	End Enum


	Private mblnIsInit As Boolean = False
	''' <summary>
	''' Random keys, unique to this instance, under which DXTools stores its font, its graphics
	''' context and the quad's vertex buffer.
	''' </summary>
	Private mstrDefaultFont As String = Guid.NewGuid.ToString
	Private mstrGraphics As String = Guid.NewGuid.ToString
	Private mintTargetFPS As Integer = 60
	Private mlngLastSceneRender As Long = 0
	Private mlngLastRenderTime As Long = 0
	Private mobjTextures As MelleNor.ResourceCollection(Of String, Microsoft.DirectX.Direct3D.BaseTexture, ResourceOrigin)
	Private WithEvents mobjMaterialSystem As xMaterialSystem.MaterialSystem
	Private mobjRenderSW As Stopwatch
	Private mobjFPSCounter As lanlaFen.FPSCounter
	Private WithEvents mobjDevice As Microsoft.DirectX.Direct3D.Device = Nothing
	''' <summary>
	''' Holds RenderingHasBegun at the bottom while a frame is open, with at most one phase mode
	''' above it; it is empty between frames.
	''' </summary>
	Private mobjRenderMode As Stack(Of RenderMode)
	Private mstrControlVertexBuffer As String = Guid.NewGuid.ToString
	Private mobjVertexDeclaration As Microsoft.DirectX.Direct3D.VertexDeclaration
	Private WithEvents mobjEngine As MelleNor.ZiderGameEngine
	Private mobjControl As Windows.Forms.Control
	Private mfrmRender As Form
	Protected Friend WithEvents ZP As EvleLia
	Private WithEvents mobjVaribles As MelleNor.VaribleCollection
	''' <summary>
	''' Set only while Terminate removes the console colour settings, so that
	''' mobjVaribles_BeforeRemove lets those removals through.
	''' </summary>
	Private mblnRemovingVaribles As Boolean = False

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


	Private Sub FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
		mobjEngine.StopRunning()
	End Sub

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
			' Clamps the value, so 0 or -5 is stored as 1.
			If Value < 1 Then
				Value = 1
			End If

			mintTargetFPS = Value
		End Set
	End Property

	''' <summary>
	''' Creates the game window, sized so its client area is the screen size; closing it stops
	''' the engine.
	''' </summary>
	Private Sub CreateRenderForm()
		If mobjControl Is Nothing Then
			Dim objSettings As MelleNor.GameSettings = mobjEngine.GameSettings
			Dim frmRender As New Form
			' The border style is set before the size is worked out, so the border allowance below
			' matches the style in use.
			frmRender.FormBorderStyle = CType(IIf(objSettings.StartWindowed, FormBorderStyle.Sizable, FormBorderStyle.None), FormBorderStyle)
			' Adds the border and caption size to the wanted client size. For example, if they
			' take 16 by 38 pixels, an 800x600 screen size gives an 816x638 window.
			frmRender.Size = objSettings.ScreenSize + (frmRender.Size - frmRender.ClientSize)
			frmRender.Text = objSettings.GameTitle
			frmRender.StartPosition = FormStartPosition.CenterScreen
			AddHandler frmRender.FormClosing, AddressOf FormClosing
			frmRender.Show()
			mobjControl = frmRender
			mfrmRender = frmRender
		End If
	End Sub

	Private Sub DoInit()
		If mobjEngine.Control IsNot Nothing Then

			Dim objSettings As MelleNor.GameSettings = mobjEngine.GameSettings

			If objSettings.StartWindowed = True Then
				' In windowed mode the device is created at 640x480, whatever the screen size
				' setting is.
				If DXTools.Graphics.InitGraphics(mstrGraphics, mobjEngine.Control, True, 640, 480, DirectX.Direct3D.Format.X8R8G8B8, DirectX.Direct3D.DepthFormat.D16, -1, False) = False Then
				End If
			Else
				Dim objFormat As Microsoft.DirectX.Direct3D.Format = DirectX.Direct3D.Format.X8R8G8B8

				' Tries back-buffer formats from richest to poorest: X8R8G8B8, A8R8G8B8, R8G8B8,
				' R5G6B5. It stops at the first one that the adapter lists for the screen size and
				' that also initialises. After R5G6B5 it stops either way, and setup goes on.
				Do While True
					If DXTools.GeneralHelpers.ModeAvailible(0, objSettings.ScreenWidth, objSettings.ScreenHeight, objFormat) = True Then
						If DXTools.Graphics.InitGraphics(mstrGraphics, mobjEngine.Control, False, objSettings.ScreenWidth, objSettings.ScreenHeight, objFormat, DirectX.Direct3D.DepthFormat.D16, -1, False) = True Then
							Exit Do
						End If
					End If

					Select Case objFormat
						Case DirectX.Direct3D.Format.X8R8G8B8
							objFormat = DirectX.Direct3D.Format.A8R8G8B8
						Case DirectX.Direct3D.Format.A8R8G8B8
							objFormat = DirectX.Direct3D.Format.R8G8B8
						Case DirectX.Direct3D.Format.R8G8B8
							objFormat = DirectX.Direct3D.Format.R5G6B5
						Case DirectX.Direct3D.Format.R5G6B5
							Exit Do
						Case Else
							Exit Do
					End Select
				Loop
			End If

			DXTools.Graphics.SetCurrentDevice(mstrGraphics)
			Me.mobjDevice = DXTools.Graphics.GetCurrentD3DDevice

			Dim objFont As New Font(My.Resources.DefaultRenderFont, 12, FontStyle.Regular)
			DXTools.Fonts.CreateFont(mstrDefaultFont, objFont, False, Nothing)

			mobjMaterialSystem = New xMaterialSystem.MaterialSystem(mobjDevice)
			Me.mobjTextures = New MelleNor.ResourceCollection(Of String, DirectX.Direct3D.BaseTexture, ResourceOrigin)
			' The console steps its lines by the height of the default font.
			mobjEngine.Console.LineHeight = objFont.Height

			mobjRenderSW = New Stopwatch
			mobjFPSCounter = New lanlaFen.FPSCounter(mobjEngine.GetSystemTimeFrequency)

			' A 1x1 quad in the XY plane with its normal facing -Z and UVs that match its corners.
			' It is drawn as a triangle fan, and DrawVB scales and moves it to any rectangle.
			Dim lstVertex(3) As ZiderVertex
			lstVertex(0) = New ZiderVertex(0, 0, 0, 0, 0, -1, 0, 0)
			lstVertex(1) = New ZiderVertex(1, 0, 0, 0, 0, -1, 1, 0)
			lstVertex(2) = New ZiderVertex(1, 1, 0, 0, 0, -1, 1, 1)
			lstVertex(3) = New ZiderVertex(0, 1, 0, 0, 0, -1, 0, 1)

			If DXTools.VertexBuffers.CreateVertexBuffer(Me.mstrControlVertexBuffer, lstVertex(0).GetType, lstVertex, DirectX.Direct3D.Usage.None, DirectX.Direct3D.Pool.Managed, DirectX.Direct3D.PrimitiveType.TriangleFan) = False Then
			End If

			Dim elem() As Microsoft.DirectX.Direct3D.VertexElement = DirectX.Direct3D.VertexInformation.DeclaratorFromFormat(ZiderVertex.Format)

			Me.mobjVertexDeclaration = New Microsoft.DirectX.Direct3D.VertexDeclaration(Me.mobjDevice, elem)

			mobjEngine.Console.RenderConsoleMethod = AddressOf DoRenderConsole

			DXTools.Lights.EnableLighting(mstrGraphics, True)
			' Runs the reset handler by hand so that the first device gets the same render states
			' that a later reset would restore.
			mobjDevice_DeviceReset(Me, Nothing)
		End If
	End Sub

	Public Sub Initilize(ByVal Engine As MelleNor.ZiderGameEngine) Implements MelleNor.IRender.Initilize
		If Me.mblnIsInit = False Then
			With Me.mobjEngine.GameSettings
				' These three console colours are protected from removal by
				' mobjVaribles_BeforeRemove until Terminate takes them out again.
				.AdditionalSettings.Add(My.Resources.ConsoleBackgroundColor, Color.FromArgb(64, 0, 200, 0))
				.AdditionalSettings.Add(My.Resources.ConsoleBorderColor, Color.Green)
				.AdditionalSettings.Add(My.Resources.ConsoleFontColor, Color.White)
			End With

			' Giving the engine the window runs DoInit through the ControlChanged handler.
			CreateRenderForm()
			mobjEngine.Control = mobjControl
			Me.mblnIsInit = True
		End If
	End Sub

	Public ReadOnly Property IsInitilized() As Boolean Implements MelleNor.IRender.IsInitilized
		Get
			Return Me.mblnIsInit
		End Get
	End Property

	''' <summary>
	''' Draws a control and then its children in that order. With the Z buffer off in menu mode,
	''' children paint over their parent. An invisible control hides its whole subtree, because the
	''' method returns before it recurses.
	''' </summary>
	Private Sub DrawControl(ByVal Ctrl As xFrippery.Control)
		If Ctrl.Visible = False Then
			Exit Sub
		End If

		' Loads the material only when its name isn't blank and it isn't loaded yet. For example,
		' "button" becomes GamePath\MaterialPath\button.xml. Any exception from the load is
		' swallowed, and RenderEffect is still called.
		If (Ctrl.Material.Trim = String.Empty OrElse mobjMaterialSystem.MaterialExists(Ctrl.Material) = True) = False Then
			Dim objSettings As MelleNor.GameSettings = mobjEngine.GameSettings
			Dim strPath As String = IO.Path.Combine(objSettings.GamePath, objSettings.MaterialPath)
			strPath = IO.Path.Combine(strPath, Ctrl.Material)
			If IO.Path.HasExtension(strPath) = False Then
				strPath = IO.Path.ChangeExtension(strPath, "xml")
			End If

			Try
				mobjMaterialSystem.LoadMaterial(strPath)
			Catch
			End Try
		End If

		' During menu rendering this raises BeginFFRenderingPass with the control as sender, and
		' that handler draws the control's background quad.
		mobjMaterialSystem.RenderEffect(Ctrl, Ctrl.Material)

		If (Ctrl.Font Is Nothing OrElse Ctrl.Text = String.Empty) = False Then
			' The format starts at zero, and the alignment ORs in one vertical flag and one
			' horizontal flag. An alignment not listed here leaves it at zero.
			Dim format As DirectX.Direct3D.DrawTextFormat

			Select Case Ctrl.TextAlignment
				Case ContentAlignment.BottomCenter
					format = format Or DirectX.Direct3D.DrawTextFormat.Bottom Or DirectX.Direct3D.DrawTextFormat.Center
				Case ContentAlignment.BottomLeft
					format = format Or DirectX.Direct3D.DrawTextFormat.Bottom Or DirectX.Direct3D.DrawTextFormat.Left
				Case ContentAlignment.BottomRight
					format = format Or DirectX.Direct3D.DrawTextFormat.Bottom Or DirectX.Direct3D.DrawTextFormat.Right
				Case ContentAlignment.MiddleCenter
					format = format Or DirectX.Direct3D.DrawTextFormat.VerticalCenter Or DirectX.Direct3D.DrawTextFormat.Center
				Case ContentAlignment.MiddleLeft
					format = format Or DirectX.Direct3D.DrawTextFormat.VerticalCenter Or DirectX.Direct3D.DrawTextFormat.Left
				Case ContentAlignment.MiddleRight
					format = format Or DirectX.Direct3D.DrawTextFormat.VerticalCenter Or DirectX.Direct3D.DrawTextFormat.Right
				Case ContentAlignment.TopCenter
					format = format Or DirectX.Direct3D.DrawTextFormat.Top Or DirectX.Direct3D.DrawTextFormat.Center
				Case ContentAlignment.TopLeft
					format = format Or DirectX.Direct3D.DrawTextFormat.Top Or DirectX.Direct3D.DrawTextFormat.Left
				Case ContentAlignment.TopRight
					format = format Or DirectX.Direct3D.DrawTextFormat.Top Or DirectX.Direct3D.DrawTextFormat.Right
			End Select

			Dim rect As Drawing.RectangleF = Ctrl.Bounds
			' Both corners are turned into screen space so that the text rectangle and the scissor
			' follow the control's position on screen, whatever its nesting.
			Dim TopLeft As PointF = Ctrl.PointToScreen(Nothing)
			Dim BottomRight As PointF = Ctrl.PointToScreen(New PointF(Ctrl.Width, Ctrl.Height))
			Dim r As Rectangle = Rectangle.FromLTRB(CInt(TopLeft.X), CInt(TopLeft.Y), CInt(BottomRight.X), CInt(BottomRight.Y))

			EnsureFontExists(Ctrl.Font)
			' Clips the text to the control's own screen rectangle. EndRenderingMenu puts the full
			' client area back.
			DXTools.Graphics.SetScissorRectangle(mstrGraphics, r)
			DXTools.DrawingHelpers.DrawText(FontKey(Ctrl.Font), Ctrl.Text, r, format, Ctrl.TextColor)
		End If

		For intIndex As Integer = 0 To Ctrl.Children.Count - 1
			DrawControl(Ctrl.Children(intIndex))
		Next
	End Sub

	Public Sub New(ByVal ZP As EvleLia, ByVal Engine As MelleNor.ZiderGameEngine)
		If ZP Is Nothing Then
			Throw New ArgumentNullException("ZP")
		End If

		If Engine Is Nothing Then
			Throw New ArgumentNullException("Engine")
		End If

		Me.ZP = ZP
		Me.mobjEngine = Engine
		Me.mobjRenderMode = New Stack(Of RenderMode)
		mobjVaribles = mobjEngine.GameSettings.AdditionalSettings
	End Sub

	Private Sub mobjMaterialSystem_BeginFFRenderingPass(ByVal sender As Object, ByVal e As xMaterialSystem.FFRenderPassEventArgs) Handles mobjMaterialSystem.BeginFFRenderingPass
		' Stack.Peek throws on an empty stack, so this handler relies on being raised only inside
		' a frame.
		Select Case mobjRenderMode.Peek
			Case RenderMode.RenderingScene
			Case RenderMode.RenderingMenu
				Dim ctrl As xFrippery.Control = Nothing

				If TypeOf sender Is xFrippery.Control Then
					ctrl = DirectCast(sender, xFrippery.Control)
				Else
					Exit Sub
				End If

				Dim pt As PointF = ctrl.PointToScreen(Nothing)
				' For example, a 200x30 control at screen position (100,50) gets the unit quad
				' stretched over (100,50) to (300,80).
				DrawVB(mstrControlVertexBuffer, pt.X, pt.Y, ctrl.Width, ctrl.Height)
			Case RenderMode.NotRendering
		End Select
	End Sub

	Private Sub DrawVB(ByVal Name As String, ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single)
		' Multiply sets the matrix to itself times the argument, so the world matrix is Identity x
		' Scale x Translate: the quad is stretched first and then moved.
		Dim world As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Identity
		world.Multiply(Microsoft.DirectX.Matrix.Scaling(Width, Height, 1))
		world.Multiply(Microsoft.DirectX.Matrix.Translation(X, Y, 0))
		Me.mobjDevice.Transform.World = world

		DXTools.DrawingHelpers.DrawVertexBuffer(Name)
	End Sub

	Private Sub mobjMaterialSystem_BeginRenderingPass(ByVal sender As Object, ByVal e As xMaterialSystem.RenderPassEventArgs) Handles mobjMaterialSystem.BeginRenderingPass
	End Sub

	Private Sub mobjMaterialSystem_LoadEffectFile(ByVal filename As String, ByRef Value As System.IO.Stream) Handles mobjMaterialSystem.LoadEffectFile
	End Sub

	Private Sub mobjMaterialSystem_LoadIncludeFile(ByVal includeType As Microsoft.DirectX.Direct3D.IncludeType, ByVal filename As String, ByRef Value As System.IO.Stream) Handles mobjMaterialSystem.LoadIncludeFile
	End Sub

	Private Sub mobjMaterialSystem_LoadTexture(ByVal File As String, ByRef T As Microsoft.DirectX.Direct3D.BaseTexture, ByRef Cancel As Boolean) Handles mobjMaterialSystem.LoadTexture
		' The full path is both the cache key and the load path. A rooted path is used as it is,
		' and a relative one is resolved under GamePath\TexturePath.
		Dim strTextureKey As String = String.Empty

		If IO.Path.IsPathRooted(File) = True Then
			strTextureKey = File
		Else
			Dim objSettings As MelleNor.GameSettings = mobjEngine.GameSettings
			strTextureKey = IO.Path.Combine(objSettings.GamePath, objSettings.TexturePath)
			strTextureKey = IO.Path.Combine(strTextureKey, File)
		End If


		' Each texture file is loaded once and then shared through mobjTextures until a resize or
		' cleanup empties the cache.
		If mobjTextures.ContainsKey(strTextureKey) = True Then
			T = mobjTextures(strTextureKey)
		Else
			T = DXTools.Textures.LoadTexture(strTextureKey, 0, DirectX.Direct3D.Filter.Linear, DirectX.Direct3D.Filter.Linear, 0)
			mobjTextures.Add(ResourceOrigin.File, strTextureKey, T)
		End If
	End Sub

	Private Sub mobjMaterialSystem_SetupEffect(ByVal sender As Object, ByVal e As xMaterialSystem.Effect) Handles mobjMaterialSystem.SetupEffect
	End Sub

	Private Sub mobjDevice_DeviceReset(ByVal sender As Object, ByVal e As EventArgs) Handles mobjDevice.DeviceReset
		With mobjDevice
			' Sets every texture stage the device supports to two-component texture coordinates.
			For intIndex As Integer = 0 To .DeviceCaps.MaxTextureBlendStages - 1
				.TextureState(intIndex).TextureTransform = DirectX.Direct3D.TextureTransform.Count2
			Next

			.RenderState.ZBufferEnable = True
			.RenderState.CullMode = DirectX.Direct3D.Cull.CounterClockwise
			.RenderState.FillMode = DirectX.Direct3D.FillMode.Solid
			' Standard alpha blending, so the alpha of the console background colour makes it
			' see-through.
			.RenderState.AlphaBlendEnable = True
			.RenderState.SourceBlend = DirectX.Direct3D.Blend.SourceAlpha
			.RenderState.DestinationBlend = DirectX.Direct3D.Blend.InvSourceAlpha
			.VertexDeclaration = Me.mobjVertexDeclaration
			.VertexFormat = ZiderVertex.Format
		End With
	End Sub

	Private Sub mobjDevice_DeviceResizing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mobjDevice.DeviceResizing
		'Release teh out vertex buffers, and texutres to allow the managed pool to be re-constructed.
		For Each m As xMaterialSystem.BaseMaterial In mobjMaterialSystem.Materials.Values
			m.Dispose()
		Next
		mobjMaterialSystem.Materials.Clear()

		' After this, LoadTexture misses the cache and reloads each file, and DrawControl reloads
		' each material because MaterialExists is false again.
		For Each t As DirectX.Direct3D.BaseTexture In mobjTextures.Values
			t.Dispose()
		Next
		mobjTextures.Clear()
	End Sub

	Public Sub BeginRenderingMenu() Implements MelleNor.IRender.BeginRenderingMenu
		' Menus can only open directly inside a frame. Stack.Peek throws if BeginRender has not
		' run yet.
		If mobjRenderMode.Peek <> RenderMode.RenderingHasBegun Then
			Exit Sub
		End If

		mobjRenderMode.Push(RenderMode.RenderingMenu)
		' Sets the projection from the control's client rectangle with depth 0 to 10000, so that
		' control coordinates in pixels map straight to the screen.
		DXTools.GraphicsHelpers.SetProjectionMatrix(Me.mstrGraphics, mobjEngine.Control.ClientRectangle, 0, 10000)
		DXTools.Graphics.EnableZBuffer(mstrGraphics, False)
		' A white directional light at z = -10 shines along +Z onto the quad's -Z normal. Lights
		' from index 1 upward are switched off, so only this one and the white ambient light the
		' menu.
		mobjDevice.Lights(0).FromLight(DXTools.LightHelpers.CreateDirectionalLight(0, 0, -10, 0, 0, 1, System.Drawing.Color.White))
		mobjDevice.Lights(0).Range = 1000
		mobjDevice.Lights(0).Enabled = True
		mobjDevice.Lights(0).Update()

		For intIndex As Integer = 1 To mobjDevice.DeviceCaps.MaxActiveLights - 1
			mobjDevice.Lights(intIndex).Enabled = False
			mobjDevice.Lights(intIndex).Update()
		Next

		DXTools.Lights.SetAmbientLighting(Me.mstrGraphics, Color.White)
	End Sub

	Public Sub EndRenderingMenu() Implements MelleNor.IRender.EndRenderingMenu
		If mobjRenderMode.Peek <> RenderMode.RenderingMenu Then
			Exit Sub
		End If

		DXTools.Graphics.EnableZBuffer(True)
		mobjDevice.Lights(0).Enabled = False

		' Puts the scissor back to the whole client area so that later drawing isn't clipped to
		' the last control drawn.
		DXTools.Graphics.SetScissorRectangle(mstrGraphics, mobjEngine.Control.ClientRectangle)

		mobjRenderMode.Pop()
	End Sub

	Public Sub RenderMenu(ByVal Menu As MelleNor.Menu) Implements MelleNor.IRender.RenderMenu
		If mobjRenderMode.Peek <> RenderMode.RenderingMenu Then
			Exit Sub
		End If

		' Clips everything drawn for this menu to its container's bounds before the control tree
		' is drawn.
		DXTools.Graphics.SetScissorRectangle(mstrGraphics, Menu.ContainerControl.Bounds)
		DrawControl(Menu.ContainerControl)
	End Sub

	Public Sub BeginRender() Implements MelleNor.IRender.BeginRender
		If mblnIsInit = False Then
			Exit Sub
		End If

		' Refuses to start a new frame while one is still open. EndRender empties the stack so
		' that this test passes next time.
		If mobjRenderMode.Count <> 0 Then
			Exit Sub
		End If

		Me.mobjRenderMode.Push(RenderMode.RenderingHasBegun)
		DXTools.Graphics.BeginScene(mstrGraphics, True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
	End Sub

	Public Sub EndRender() Implements MelleNor.IRender.EndRender
		If mobjRenderMode.Peek <> RenderMode.RenderingHasBegun Then
			Exit Sub
		End If

		' The frame rate is drawn last, at pixel (10,10) with no clipping, so it sits on top of
		' everything else in the frame.
		DXTools.DrawingHelpers.DrawText(mstrDefaultFont, mobjFPSCounter.FPS.ToString, 10, 10, DirectX.Direct3D.DrawTextFormat.NoClip, System.Drawing.Color.White)
		DXTools.Graphics.EndScene(mstrGraphics, True, DirectX.Direct3D.Filter.None, -1)
		' Clears rather than pops, so any phase left open is dropped along with the frame.
		mobjRenderMode.Clear()
	End Sub

	Public Sub RenderScene() Implements MelleNor.IRender.RenderScene
		If mobjRenderMode.Peek <> RenderMode.RenderingHasBegun Then
			Exit Sub
		End If

		mobjRenderMode.Push(RenderMode.RenderingScene)
		' The stopwatch measures only this scene pass. Its ticks go to LastRenderTime, and the
		' engine clock time goes to LastSceneRenderTime.
		mobjRenderSW.Reset()
		mobjRenderSW.Start()

		For intLayer As Integer = 0 To ZP.Map.Layers.Count - 1
			Dim obj As Layer = ZP.Map.Layers(intLayer)
			If obj.Visible = True Then
				Dim lst As List(Of xSceneLookUp.IEntry) = obj.Organizer.GetAllEntries
				For Each e As xSceneLookUp.IEntry In lst

				Next
			End If
		Next

		mobjRenderSW.Stop()
		mlngLastRenderTime = mobjRenderSW.ElapsedTicks
		mlngLastSceneRender = mobjEngine.GetSystemTime
		' The counter was built with the engine's clock frequency, and it is fed engine clock
		' times, so the frame rate is counted in scene passes.
		mobjFPSCounter.Update(mlngLastSceneRender)
		mobjRenderMode.Pop()
	End Sub

	''' <summary>
	''' Runs both on Terminate and before every re-initialisation. It frees the device and the named
	''' DXTools resources so that DoInit can create them again under the same keys.
	''' </summary>
	Private Sub DoCleanUp()
		If Me.mobjEngine IsNot Nothing Then
			mobjEngine.Console.RenderConsoleMethod = Nothing
		End If

		Me.mobjRenderSW = Nothing
		Me.mobjFPSCounter = Nothing

		If Me.mobjTextures IsNot Nothing Then
			For Each m As Microsoft.DirectX.Direct3D.Texture In mobjTextures.Values
				If m IsNot Nothing Then m.Dispose()
			Next
			mobjTextures.Clear()
		End If

		Me.mobjTextures = Nothing
		Me.mobjVertexDeclaration = Nothing
		DXTools.Fonts.RemoveFont(Me.mstrDefaultFont, True)
		DXTools.VertexBuffers.RemoveVertexBuffer(Me.mstrControlVertexBuffer, True)
		DXTools.Graphics.ShutdownGraphics(Me.mstrGraphics, True)

		If mobjDevice IsNot Nothing Then mobjDevice.Dispose()

		Me.mobjDevice = Nothing
	End Sub

	Public Sub Terminate() Implements MelleNor.IRender.Terminate
		' Only acts once per initialisation, and never after Dispose.
		If Me.disposedValue = False AndAlso mblnIsInit = True Then
			DoCleanUp()

			Dim sett As MelleNor.GameSettings = mobjEngine.GameSettings
			' Raises the flag around the removals so that the BeforeRemove handler doesn't cancel
			' them.
			mblnRemovingVaribles = True
			sett.AdditionalSettings.Remove(My.Resources.ConsoleBackgroundColor)
			sett.AdditionalSettings.Remove(My.Resources.ConsoleBorderColor)
			sett.AdditionalSettings.Remove(My.Resources.ConsoleFontColor)
			mblnRemovingVaribles = False
			mblnIsInit = False
		End If
	End Sub

	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				Terminate()
				Me.mobjRenderMode.Clear()
				Me.mobjRenderMode = Nothing
			End If
		End If
		Me.disposedValue = True
	End Sub

#Region " IDisposable Support "
	' Do not change or add Overridable to these methods.
	' Put cleanup code in Dispose(ByVal disposing As Boolean).
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	Private disposedValue As Boolean = False        ' To detect redundant calls

#End Region

	''' <summary>
	''' A new control rebuilds the whole device and closes the window this renderer opened. A
	''' Nothing control leaves the current one in place.
	''' </summary>
	Private Sub mobjEngine_ControlChanged(ByVal OldValue As System.Windows.Forms.Control, ByVal NewValue As System.Windows.Forms.Control) Handles mobjEngine.ControlChanged
		' DoCleanUp runs before DoInit so that the old device and named resources are released
		' before new ones take the same keys.
		mobjControl = Nothing
		mobjControl = NewValue

		If Me.mobjControl IsNot Nothing Then
			DoCleanUp()
			' The handler is removed before the renderer's own window is closed, so closing it
			' doesn't stop the engine. If the new control is that window, it stays open.
			If mfrmRender IsNot Nothing AndAlso mobjControl IsNot mfrmRender Then
				RemoveHandler mfrmRender.FormClosing, AddressOf FormClosing
				mfrmRender.Close()
				mfrmRender = Nothing
			End If
			DoInit()
		End If
	End Sub

	Public Sub BeginRenderingConsole() Implements MelleNor.IRender.BeginRenderingConsole
		If mobjRenderMode.Peek <> RenderMode.RenderingHasBegun Then
			Exit Sub
		End If

		mobjRenderMode.Push(RenderMode.RenderingConsole)
		' The console is drawn without depth testing, so it always covers the scene.
		DXTools.Graphics.EnableZBuffer(False)
	End Sub

	Public Sub EndRenderingConsole() Implements MelleNor.IRender.EndRenderingConsole
		If mobjRenderMode.Peek <> RenderMode.RenderingConsole Then
			Exit Sub
		End If

		DXTools.Graphics.EnableZBuffer(True)
		mobjRenderMode.Pop()
	End Sub

	''' <summary>
	''' DoInit hands this to the engine console as its RenderConsoleMethod, and DoCleanUp takes it
	''' back.
	''' </summary>
	Private Sub DoRenderConsole()
		Static blnFlashToggle As Boolean
		Static lngFlashToggleTime As Long

		Dim lngTime As Long = mobjEngine.GetSystemTime()
		Dim lngFreq As Long = mobjEngine.GetSystemTimeFrequency()

		' The static toggle flips the cursor every half second of engine time. For example, with a
		' frequency of 1000 it flips once more than 500 ticks have passed since the last flip.
		If lngTime > lngFlashToggleTime + (lngFreq \ 2L) Then
			blnFlashToggle = Not blnFlashToggle
			lngFlashToggleTime = lngTime
		End If

		Dim ctrl As Windows.Forms.Control = mobjEngine.Control
		Dim rec As Rectangle = ctrl.ClientRectangle

		' Bottom and top are passed in swapped order so that y grows downward, which matches the
		' pixel coordinates used below.
		Me.mobjDevice.Transform.Projection = DirectX.Matrix.OrthoOffCenterLH(0, rec.Right, rec.Bottom, 0, 1, 10000)
		Me.mobjDevice.Transform.World = DirectX.Matrix.Identity

		Dim height As Single = ctrl.ClientSize.Height * (mobjEngine.Console.MaxConsolePercentage / 100)
		' The console's current height is a share of the client height. For example, 40% of a
		' 600-pixel client is 240 pixels, and with 18-pixel lines the entry line sits at y = 222.
		Dim consoleheight As Single = ctrl.ClientSize.Height * (mobjEngine.Console.CurrentConsolePercentage / 100)
		Dim y As Integer = CInt(consoleheight - mobjEngine.Console.LineHeight)
		Dim x As Single = ctrl.ClientSize.Width
		Dim rcCon As New RectangleF(0, 0, x - 1, consoleheight - 1)
		Dim FontClr As Drawing.Color
		Dim BorderClr As Drawing.Color
		Dim BkClr As Drawing.Color

		Me.mobjVaribles.GetValue(My.Resources.ConsoleFontColor, FontClr)
		Me.mobjVaribles.GetValue(My.Resources.ConsoleBorderColor, BorderClr)
		Me.mobjVaribles.GetValue(My.Resources.ConsoleBackgroundColor, BkClr)

		Me.mobjVaribles.GetValue(My.Resources.ConsoleBackgroundColor, BkClr)

		DXTools.Materials.ApplyMaterial(Me.mstrGraphics, BkClr)

		DrawVB(Me.mstrControlVertexBuffer, 0, 0, x - 1, consoleheight - 1)

		DXTools.DrawingHelpers.BeginLineDrawing()
		DXTools.DrawingHelpers.DrawRectangle(rcCon, BorderClr)
		' A line one text line above the bottom edge separates the entry line from the history.
		DXTools.DrawingHelpers.DrawLine(rcCon.Left, rcCon.Bottom - mobjEngine.Console.LineHeight, rcCon.Width, rcCon.Bottom - mobjEngine.Console.LineHeight, BorderClr)
		DXTools.DrawingHelpers.EndLineDrawing()

		If blnFlashToggle = True Then
			DXTools.DrawingHelpers.DrawText(Me.mstrDefaultFont, mobjEngine.Console.Entryline + "_", 2, y, FontClr)
		Else
			DXTools.DrawingHelpers.DrawText(Me.mstrDefaultFont, mobjEngine.Console.Entryline, 2, y, FontClr)
		End If

		y -= mobjEngine.Console.LineHeight

		' Entries are drawn upward, one line height apart, and a line that is only partly visible
		' at the top still counts. The loop stops once y falls to -LineHeight or below.
		For Each s As String In mobjEngine.Console.Entries
			If y > (0 - mobjEngine.Console.LineHeight) Then
				DXTools.DrawingHelpers.DrawText(Me.mstrDefaultFont, s, 2, y, FontClr)
				y -= mobjEngine.Console.LineHeight
			Else
				Exit For
			End If
		Next
	End Sub

	Public Sub RenderConsole() Implements MelleNor.IRender.RenderConsole
		mobjEngine.Console.Render()
	End Sub

	''' <summary>
	''' Creates a Direct3D font for a control's font the first time it is seen, and reuses it after
	''' that.
	''' </summary>
	Private Sub EnsureFontExists(ByVal F As Font)
		If DXTools.Fonts.FontExists(FontKey(F)) = False Then
			DXTools.Fonts.CreateFont(FontKey(F), F, False, Nothing)
		End If
	End Sub

	''' <summary>
	''' Font.ToString holds the family and size but not the style, so the style is added.
	''' </summary>
	Private Shared Function FontKey(ByVal F As Font) As String
		Return F.ToString & F.Style.ToString
	End Function

	Private Sub mobjVaribles_BeforeRemove(ByRef Cancel As Boolean, ByVal Name As String) Handles mobjVaribles.BeforeRemove
		Select Case Name
			Case My.Resources.ConsoleFontColor
			Case My.Resources.ConsoleBorderColor
			Case My.Resources.ConsoleBackgroundColor
			Case Else
				Exit Sub
		End Select


		' Only the three console colour settings are guarded here. Their removal is cancelled
		' unless Terminate has raised mblnRemovingVaribles.
		Cancel = Not Me.mblnRemovingVaribles
	End Sub


	''' <summary>
	''' Position, normal and one set of texture coordinates, in the field order that the Format
	''' flags describe.
	''' </summary>
	Friend Structure ZiderVertex
		Public X As Single
		Public Y As Single
		Public Z As Single
		Public nX As Single
		Public nY As Single
		Public nZ As Single
		Public tU0 As Single
		Public tV0 As Single

		Public Shared ReadOnly Format As DirectX.Direct3D.VertexFormats = DirectX.Direct3D.VertexFormats.Normal Or DirectX.Direct3D.VertexFormats.Position Or DirectX.Direct3D.VertexFormats.Texture1


		''' <summary>
		''' Eight Single fields of 4 bytes each make the 32 bytes returned here.
		''' </summary>
		Public Shared ReadOnly Property StrideSize() As Integer
			Get
				Return 32
			End Get
		End Property

		''' <summary>
		''' Any field a constructor doesn't set stays at zero, so this vertex has a zero normal and
		''' zero UVs.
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
End Class
