Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.Direct3DX
Imports lanlaFen
Imports xILikeToMoveItMoveIt
Imports DXTools

''' <summary>
''' Each frame renders the box into the back buffer, copies it to the off-screen surface
''' "BackBufferFlip", lets DoEffect rebuild that surface, then copies it back to the back buffer
''' under the help text.
''' </summary>
Public Class OffScreenSurface
	Inherits DXTTesterExt.BaseExample
	Implements DXTTesterExt.IExample

#Region "Fields"
	Private Rotate As Single
	Private mobjTimer As TimedEvents(Of String)
    Private mobjMesh As DXTools.Mesh
    Private mintEffect As Integer = 0
    Private mintFilter As TextureFilter = TextureFilter.None
	Private mobjFPS As FPSCounter
#End Region

#Region "IExample Functions and Subs"

	Public Sub Run() Implements DXTTesterExt.IExample.Run

		DoInit(True)

		Dim mobjDev As Device = Graphics.GetCurrentD3DDevice
		Dim mobjBackBuffer As Surface = Surfaces.ReturnSurface("BackBufferFlip")

		Do While (mobjForm.Created)
			mobjTimer.Update()

			RenderBox()

			' Order matters here: DoEffect reads from the back buffer, so ClearScene must come
			' after it. The final copy back then overwrites the whole cleared buffer before the
			' text is drawn.
			Dim BB As Surface = mobjDev.GetBackBuffer(0, 0, BackBufferType.Mono)
			'Get the backbuffer and put it in a secondary surface...
          	mobjDev.StretchRectangle(BB, New Rectangle(0, 0, BB.Description.Width, BB.Description.Height), _
				mobjBackBuffer, New Rectangle(0, 0, mobjBackBuffer.Description.Width, mobjBackBuffer.Description.Height), mintFilter)

			'Check for effects here...
            DoEffect(mintEffect, mobjDev, BB, mobjBackBuffer)

			'Clear the screen so we can display our effects
			Graphics.ClearScene()

			'Get our surface that contains our ...normal...scene...
            mobjDev.StretchRectangle(mobjBackBuffer, New Rectangle(0, 0, mobjBackBuffer.Description.Width, mobjBackBuffer.Description.Height), _
				BB, New Rectangle(0, 0, BB.Description.Width, BB.Description.Height), mintFilter)
			BB.Dispose()

			' The text is drawn after the copy back, so no effect is ever applied to it.
			Dim sb As String = String.Empty
			sb &= "1-4 Keys changes effect" & vbCrLf
			sb &= "    1 Standard StretchRect" & vbCrLf
			sb &= "    2 Interlaced effect" & vbCrLf
			sb &= "    3 Multi-View effect" & vbCrLf
			sb &= "    4 Simple blur effect" & vbCrLf
			sb &= "Escape or mouse click quits" & vbCrLf
			sb &= "Click or press any key to exit..." & vbCrLf
			sb &= "FPS: " & mobjFPS.FPS.ToString
			DrawingHelpers.DrawText(sb, 50, mobjForm.ClientSize.Height - 160, Color.White)

			'End the scene (and display it)
			Graphics.EndScene(True)

			'Update our FPS counter
			mobjFPS.Update(mobjTimer.Timer.GetTimeInfo(TimeInformation.SecondsPerCount))

			' Without DoEvents the click and key handlers never run, so the effect cannot change
			' and the loop never sees the form close.
			System.Windows.Forms.Application.DoEvents()
			' The next scene is opened at the bottom of the loop, so RenderBox always draws inside
			' a begun scene.
			Graphics.BeginScene(True)
		Loop

		DoCleanUp()
	End Sub

#End Region

#Region "Subs"

    ''' <summary>
    ''' Effect is 0 to 3, set by keys 1 to 4. Any other value leaves Dest holding the plain copy
    ''' made in Run.
    ''' </summary>
    Public Sub DoEffect(ByVal Effect As Integer, ByVal Dev As Device, ByVal Src As Surface, ByVal Dest As Surface)
        Select Case Effect
            Case 0
                'This is just the regular scene with no effects applied...
                Dev.StretchRectangle(Src, New Rectangle(0, 0, Src.Description.Width, Src.Description.Height), _
                    Dest, New Rectangle(0, 0, Dest.Description.Width, Dest.Description.Height), mintFilter)

            ' Green fill first, then only even columns are copied, one pixel wide. A 640 pixel
            ' width gives 320 copies, and the odd columns stay green.
            Case 1
                'Interlaced effect...
                Dev.ColorFill(Dest, New Rectangle(0, 0, Dest.Description.Width, Dest.Description.Height), Color.Green)
                ' Column rectangles reuse Src coordinates in Dest, which matches because both
                ' surfaces have the back buffer's size.
                For X As Integer = 0 To Src.Description.Width - 1 Step 2
                    Dev.StretchRectangle(Src, New Rectangle(X, 0, 1, Src.Description.Height), _
                        Dest, New Rectangle(X, 0, 1, Dest.Description.Height), mintFilter)
                Next
            ' Three half-size views offset by 100 pixels. On 800x600 they are 400x300 at (10,10),
            ' (110,110) and (210,210). The last fits only while 210 plus half the size stays
            ' inside Dest, so Dest must be at least 420 wide and high.
            Case 2
                'Multi-view effect
                Dim Width As Integer = Dest.Description.Width \ 2
                Dim Height As Integer = Dest.Description.Height \ 2

                'Set background color to black
                Dev.ColorFill(Dest, New Rectangle(0, 0, Dest.Description.Width, Dest.Description.Height), Color.Black)
                'Set our original size in the upper-left corner
                Dev.StretchRectangle(Src, New Rectangle(0, 0, Src.Description.Width, Src.Description.Height), _
                    Dest, New Rectangle(10, 10, Width, Height), mintFilter)

                'Draw second
                Dev.StretchRectangle(Src, New Rectangle(0, 0, Src.Description.Width, Src.Description.Height), _
					Dest, New Rectangle(110, 110, Width, Height), mintFilter)

                'Draw third
                Dev.StretchRectangle(Src, New Rectangle(0, 0, Src.Description.Width, Src.Description.Height), _
					Dest, New Rectangle(210, 210, Width, Height), mintFilter)

            ' A downscale to one eighth and back up again blurs through filtering. 640x480 passes
            ' through 80x60. With TextureFilter.None the result is blocky instead.
            Case 3
                'Simple blur via minimal stretchrect...
                Dim Width As Integer = Dest.Description.Width \ 8	'Divide source into 8 equal pieces
                Dim Height As Integer = Dest.Description.Height \ 8
				' Created in DoInit at one eighth of the back buffer size.
				Dim tex As Surface = Surfaces.ReturnSurface("OneEigth")

				Dev.ColorFill(Dest, New Rectangle(0, 0, Dest.Description.Width, Dest.Description.Height), Color.Black)

                'Draw a small version of our image...
                Dev.StretchRectangle(Src, New Rectangle(0, 0, Src.Description.Width, Src.Description.Height), _
					tex, New Rectangle(0, 0, tex.Description.Width, tex.Description.Height), mintFilter)

                'Stretch image back out to full size so things begin to blur a little due to texture filtering
                Dev.StretchRectangle(tex, New Rectangle(0, 0, tex.Description.Width, tex.Description.Height), _
                    Dest, New Rectangle(0, 0, Src.Description.Width, Src.Description.Height), mintFilter)
        End Select
    End Sub

	Public Sub RenderBox()
		'Our main scene is quite simple, just a single object (our box)
		Dim mat As Matrix = Matrix.Identity

		Cameras.ApplyCamera("Cam")
		' Translation comes before rotation, so the offset box swings around the world origin
		' where the camera sits, not around its own centre.
		mat.Multiply(Matrix.Translation(0, -500, 0))
		'Rotate it a bit so we can see it's a 3D object...
		mat.Multiply(Matrix.RotationYawPitchRoll(Rotate, Rotate, 0))

		GraphicsHelpers.SetWorldMatrix(mat)
		'Draw the box
		DrawingHelpers.DrawMesh("Box", True)
	End Sub

	''' <summary>
	''' Handlers are detached before base cleanup. The timer is cleared before it is disposed.
	''' </summary>
	Protected Overrides Sub DoCleanUp()

		mobjFPS = Nothing

		If Not (mobjForm Is Nothing) Then
			RemoveHandler mobjForm.Click, AddressOf Form_Click
			RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
		End If

		mobjTimer.Clear()
		mobjTimer.Dispose()
		mobjTimer = Nothing
		MyBase.DoCleanUp()
	End Sub

	Protected Overloads Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16)
		MyBase.DoInit()

		mobjForm.Text = "D3D Render-to-Surface via StretchRect Example"
		AddHandler mobjForm.Click, AddressOf Me.Form_Click
		AddHandler mobjForm.KeyDown, AddressOf Me.Form_KeyDown
		' The mesh, material and texture are registered by name, and the Add calls below must use
		' the same names.
		GeoHelpers.LoadMesh("Box", LoadResource("SkyBox.X", "DX9Tools_Tester."))

		'Add our material (which is white in color)
		Materials.AddMaterial("White", Color.White, Color.White, False)

		'Our 2D image which when rasterized is 352x416 (width and height of our mesh)
		Textures.AddTexture("Back", LoadResourceImage("Back.png", "DX9Tools_Tester."))

		'Get and setup our mesh...
		Meshes.GetMesh("Box", mobjMesh)
		mobjMesh.Materials.Add("White")
		mobjMesh.Textures.Add("Back")

		Cameras.AddCamera("Cam", 0, 0, 0, 0, 0, 10, 0, 1, 0, Geometry.DegreeToRadian(90), 1, 10000, False)

		Lights.EnableLighting(False)

        Dim Dev As Device = Graphics.GetCurrentD3DDevice
        Dim DestForm As Format = Dev.GetBackBuffer(0, 0, BackBufferType.Mono).Description.Format

		'Create our timer that updates our rotation...
		mobjTimer = New TimedEvents(Of String)(New HiResolutionTimer)
		' Rotation advances on this timer rather than once per frame.
		mobjTimer.AddInterval(mobjTimer.Timer.GetTimeInfo(TimeInformation.TicksPerCount) \ 60, "RotateMethod", True, AddressOf RotateMethod)

		mobjFPS = New FPSCounter(mobjTimer.Timer.GetTimeInfo(TimeInformation.TicksPerCount))

        Dim devCaps As Caps = Dev.DeviceCaps

        ' A mode is chosen only when the device supports it for both minifying and magnifying in
        ' StretchRect, with anisotropic tried first.
        With (devCaps.StretchRectangleFilterCaps)

            'Check for Anisotropic first
            If .SupportsMagnifyAnisotropic And .SupportsMinifyAnisotropic Then
                mintFilter = TextureFilter.Anisotropic
            ElseIf .SupportsMagnifyLinear And .SupportsMinifyLinear Then
                'No Anisotropic, but does support linear filtering for minification and magnification of textures
                mintFilter = TextureFilter.Linear
            Else
                'No filtering...
                mintFilter = TextureFilter.None
            End If

        End With

		With Dev.PresentationParameters
			' Both surfaces follow the back buffer size, which the full-surface rectangles in Run
			' and DoEffect depend on.
			Surfaces.CreateRenderTargetSurface("BackBufferFlip", .BackBufferWidth, .BackBufferHeight)
            Surfaces.CreateRenderTargetSurface("OneEigth", .BackBufferWidth \ 8, .BackBufferHeight \ 8)
		End With

		' The first scene; Run begins each next one at the bottom of its loop.
		Graphics.BeginScene(True)
	End Sub

	Private Sub RotateMethod()
		Static Angle As Single
		Angle += 0.4F   'Adjust this down or up as you see fit...
		' Angle cycles 0.4, 0.8, then 1.2 resets to 0. Each cycle adds about 0.0035 + 0.0070 + 0 =
		' 0.0105 radians to Rotate.
		If Angle > 1.0F Then Angle = 0.0F
		Rotate += CSng(Math.Sin(Geometry.DegreeToRadian(Angle))) / 2.0F
	End Sub

#End Region

#Region "Form Events"

	Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		mobjForm.Close()
	End Sub

	Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		Select Case e.KeyCode
			Case Keys.Escape
				mobjForm.Close()
			Case Keys.D1, Keys.NumPad1
				mintEffect = 0
			Case Keys.D2, Keys.NumPad2
				mintEffect = 1
			Case Keys.D3, Keys.NumPad3
				mintEffect = 2
			Case Keys.D4, Keys.NumPad4
				mintEffect = 3
		End Select
	End Sub

#End Region

#Region "IExample Interface"

	Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
		Return "Demonstrates StretchRect method on the Direct3D.Device object, as well as an alternate way of rendering to a texture."
	End Function

	Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
		Return New Bitmap(Me.GetType, "OffScreenSurf.png")
	End Function

	Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
		Return "Off screen surface"
	End Function

#End Region

End Class
