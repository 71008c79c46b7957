' Shows a textured quad whose texture pixels are read, changed by a chosen effect and written back
' about thirty times a second. DoInit loads the texture, builds the quad, fills the modifier stack
' and schedules UpdateSurf on a timer. Run calls the timer's Update each frame before drawing.
' Effects build up over time, because every tick starts from the pixels the previous tick wrote,
' so choosing a new effect reloads the original texture before SetupModifier rebuilds the stack.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.Direct3DX

Imports DXTools
Imports lanlaFen
Imports DXTTesterExt
Partial Public Class LockSurfaceFX
	Inherits DXTTesterExt.BaseExample
	Implements DXTTesterExt.IExample

	''' <summary>
	''' One entry per texture column. DoInit sets each one to a random value from 0 up to the
	''' texture height.
	''' </summary>
	Private Speeds() As Single
	Private Values() As Single
	Private mobjTimer As TimedEvents(Of String)
	''' <summary>
	''' Holds the modifiers that UpdateSurf applies to the raw pixel bytes. SetupModifier empties
	''' and refills it for the current effect.
	''' </summary>
	Private mobjEffect As ModifierStack(Of Byte())
	''' <summary>
	''' The current effect. The enum values run 0 to 4 in the same order as keys 1 to 5 in
	''' Form_KeyDown.
	''' </summary>
	Private mintEffect As Effects = Effects.GreyScale
	Private mobjFPS As FPSCounter

	Private Enum Effects As Integer
		GreyScale = 0
		Snow = 1
		ColorSwap = 2
		Slide = 3
		SlideGreyScale = 4
	End Enum

	Public Sub Run() Implements DXTTesterExt.IExample.Run
		DoInit()

		Dim Str As String = "Click or press Escape to exit..." & ControlChars.NewLine
		Str &= "To change effect press keys 1-5" & ControlChars.NewLine
		Str &= "    1: Greyscale" & ControlChars.NewLine
		Str &= "    2: Snow" & ControlChars.NewLine
		Str &= "    3: Color Swap" & ControlChars.NewLine
		Str &= "    4: Slide" & ControlChars.NewLine
		Str &= "    5: SlideGreyScale" & ControlChars.NewLine
		Str &= "Current effect is: "

		While mobjForm.Created
			' Runs UpdateSurf when its interval has elapsed, before the scene begins, so the
			' texture is changed before this frame's drawing starts.
			mobjTimer.Update()

			DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")
			DXTools.GraphicsHelpers.SetProjectionMatrix(mobjForm.ClientRectangle, 0.0F, 10000.0F)

			Dim World As Matrix = Matrix.Identity

			' The world matrix is identity times scaling times translation, so the quad is scaled
			' first and then moved. The corner (100, 100) lands at (350 + 225, 350 + 75) = (575,
			' 425).
			World.Multiply(Matrix.Scaling(3.5F, 3.5F, 1))
			World.Multiply(Matrix.Translation(225, 75, 0))

			DXTools.GraphicsHelpers.SetWorldMatrix(World)
			DXTools.DrawingHelpers.DrawVertexBuffer("Mesh", "CBX", 0)

			DXTools.DrawingHelpers.DrawText(Str & mintEffect.ToString() & ControlChars.NewLine & "FPS: " & mobjFPS.FPS.ToString(), 5, 5)

			DXTools.Graphics.EndScene(True, Filter.None, -1)

			' The counter is fed the total elapsed seconds after the frame is presented.
			mobjFPS.Update(mobjTimer.Timer.GetTimeInfo(lanlaFen.TimeInformation.TotalSeconds))
			Application.DoEvents()

		End While

		DoCleanUp()
	End Sub

	Private Sub UpdateSurf()
		Dim Tex As Texture = DXTools.Textures.ReturnTexture("CBX")
		Dim Surf As Surface = Tex.GetSurfaceLevel(0)
		Dim Desc As SurfaceDescription = Surf.Description
		' The buffer allows four bytes per pixel, so a 64 x 64 level gives 16384 bytes; this size
		' assumes a 32-bit surface format.
		Dim Data(Desc.Width * Desc.Height * 4 - 1) As Byte
		Dim R As Integer

		Dim GS As Microsoft.DirectX.GraphicsStream = Surf.LockRectangle(LockFlags.None)
		R = GS.Read(Data, 0, Data.Length)
		GS = Nothing
		' The surface is unlocked while the modifiers run and is locked again only to write the
		' result back.
		Surf.UnlockRectangle()

		mobjEffect.Modify(Data)

		GS = Surf.LockRectangle(LockFlags.None)
		GS.Write(Data, 0, Data.Length)
		GS = Nothing
		Surf.UnlockRectangle()
		' Releases the surface reference taken by GetSurfaceLevel. The texture itself stays
		' registered as CBX.
		Surf.Dispose()
	End Sub

	Protected Overrides Sub DoCleanUp()
		mobjFPS = Nothing
		mobjEffect.Dispose()
		mobjEffect = Nothing
		mobjTimer.Dispose()
		mobjTimer = Nothing
		If Not mobjForm Is Nothing Then
			RemoveHandler mobjForm.Click, AddressOf Form_Click
			RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
		End If
		MyBase.DoCleanUp()
	End Sub

	Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As DepthFormat = DepthFormat.D16)
		MyBase.DoInit(True, False, DepthFormat.D16)

		mobjForm.Text = GetName() & " Example"
		AddHandler mobjForm.Click, AddressOf Form_Click
		AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

		Dim dev As Device = DXTools.Graphics.GetCurrentD3DDevice()
		Dim Tex As Texture = LoadResourceImage("CBX.png", "DX9Tools_Tester.")
		Dim Desc As SurfaceDescription = Tex.GetSurfaceLevel(0).Description

		ReDim Speeds(Desc.Width - 1)
		ReDim Values(Desc.Width - 1)

		'Lets rand the movement a little
		Randomize()
		For I As Integer = 0 To Speeds.Length - 1
			Speeds(I) = Rnd() * Desc.Height
		Next

		DXTools.Textures.AddTexture("CBX", Tex)
		SetupGeo()

		mobjEffect = New ModifierStack(Of Byte())

		SetupModifier()

		DXTools.Lights.EnableLighting(False)
		DXTools.Graphics.SetCullMode(Cull.None)

		mobjTimer = New TimedEvents(Of String)
		Dim Span As Long = mobjTimer.Timer.GetTimeInfo(lanlaFen.TimeInformation.TicksPerSecond)
		' This is the number of ticks in 1/30 of a second. With 10,000,000 ticks per second, the
		' interval is about 333,333 ticks.
		Dim Interval As Single = Span / 30.0F
		mobjTimer.AddInterval(Interval, "UpdateSurf", False, AddressOf UpdateSurf)

		mobjFPS = New FPSCounter(Span)
	End Sub

	Public Sub SetupModifier()
		mobjEffect.Clear()
		' SlideGreyScale pushes the slide modifier first and then greyscale. Both slide cases size
		' the modifier from the current CBX level 0.
		Select Case mintEffect
			Case Effects.GreyScale
				mobjEffect.Push(New GreyscaleModifier)
			Case Effects.Snow
				mobjEffect.Push(New SnowModifier)
			Case Effects.ColorSwap
				mobjEffect.Push(New ColorSwapModifier)
			Case Effects.Slide
				Dim Tex1 As Texture = DXTools.Textures.ReturnTexture("CBX")
				Dim Desc1 As SurfaceDescription = Tex1.GetSurfaceLevel(0).Description
				mobjEffect.Push(New SlideModifier(Desc1.Width, Desc1.Height))
			Case Effects.SlideGreyScale
				Dim Tex1 As Texture = DXTools.Textures.ReturnTexture("CBX")
				Dim Desc1 As SurfaceDescription = Tex1.GetSurfaceLevel(0).Description
				mobjEffect.Push(New SlideModifier(Desc1.Width, Desc1.Height))
				mobjEffect.Push(New GreyscaleModifier)
		End Select
	End Sub

	Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		mobjForm.Close()
	End Sub

	Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		' Escape closes the form. Each digit key switches only when it picks a different effect,
		' and other keys are ignored.
		Select Case e.KeyCode
			Case Keys.Escape
				mobjForm.Close()
			Case Keys.D1, Keys.NumPad1
				If mintEffect <> Effects.GreyScale Then
					' Reloading the original image before the switch means the new effect starts
					' from clean pixels rather than from what the previous effect left.
					RestoreTexture()
					mintEffect = Effects.GreyScale
					SetupModifier()
				End If
			Case Keys.D2, Keys.NumPad2
				If mintEffect <> Effects.Snow Then
					RestoreTexture()
					mintEffect = Effects.Snow
					SetupModifier()
				End If
			Case Keys.D3, Keys.NumPad3
				If mintEffect <> Effects.ColorSwap Then
					RestoreTexture()
					mintEffect = Effects.ColorSwap
					SetupModifier()
				End If
			Case Keys.D4, Keys.NumPad4
				If mintEffect <> Effects.Slide Then
					RestoreTexture()
					mintEffect = Effects.Slide
					SetupModifier()
				End If
			Case Keys.D5, Keys.NumPad5
				If mintEffect <> Effects.SlideGreyScale Then
					RestoreTexture()
					mintEffect = Effects.SlideGreyScale
					SetupModifier()
				End If
		End Select
	End Sub

	''' <summary>
	''' Builds "Mesh": a 100 x 100 quad from (0, 0), textured over its whole face, as a triangle
	''' fan; Run scales it by 3.5 and moves it to (225, 75) in client pixels.
	''' </summary>
	Private Sub SetupGeo()
		Dim Verts() As CustomVertex.PositionTextured = {New CustomVertex.PositionTextured(0, 0, 0, 0, 0), _
			New CustomVertex.PositionTextured(100, 0, 0, 1, 0), New CustomVertex.PositionTextured(100, 100, 0, 1, 1), _
			New CustomVertex.PositionTextured(0, 100, 0, 0, 1)}
		DXTools.VertexBuffers.CreateVertexBuffer("Mesh", GetType(CustomVertex.PositionTextured), Verts, Usage.None, Pool.Managed, PrimitiveType.TriangleFan)
	End Sub

	Private Sub RestoreTexture()
		' The old CBX texture is removed before the new one is added under the same name.
		DXTools.Textures.RemoveTexture("CBX", True)
		DXTools.Textures.AddTexture("CBX", LoadResourceImage("CBX.png", "DX9Tools_Tester."))
	End Sub

	Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
		Return "Demonstrates how to lock a Direct3D.Surface, read and change the pixel data."
	End Function

	Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
		Return New Bitmap(Me.GetType(), "SurfLockFX.png")
	End Function

	Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
		Return "Surface Locking with Effects"
	End Function
End Class
