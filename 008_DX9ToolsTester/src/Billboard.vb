' Draws a skybox, a ground plane, a gear mesh and a second plane that turns about its vertical
' axis to face the camera. DoInit acquires a DirectInput mouse, adds a camera, and loads meshes
' and textures by name. Run turns mouse deltas into camera rotation, then sets a world matrix for
' each mesh before drawing it. Form_KeyDown moves the camera, and DoCleanUp releases the mouse and
' the key handler after the loop ends.
Option Strict On
Option Explicit On

Imports DXTTesterExt
Imports Microsoft.DirectX

Public Class Billboard
	Inherits DXTTesterExt.BaseExample
	Implements DXTTesterExt.IExample

	Dim mobjMouse As Microsoft.DirectX.DirectInput.Device

	Public Sub Run() Implements IExample.Run
		Dim initialrotation As Vector3
		Dim rotation As Vector3
		Dim mycameralookat As Vector3
		' Holds movement since the previous read, as DirectInput reports mouse axes in its default
		' relative mode.
		Dim ms As Microsoft.DirectX.DirectInput.MouseState

		DoInit()

		Dim text As String = "Left/Right mouse buttons rotate the camera" & vbCrLf
		text &= "W/S Move forward and backward" & vbCrLf
		text &= "A/D Strafe left and right" & vbCrLf
		text &= "Z/X Strafe up and down" & vbCrLf

		Do While mobjForm.Created
			ms = mobjMouse.CurrentMouseState

			' Deltas accumulate into degrees every frame whether or not a button is held, so the
			' next drag starts from all movement made in between.
			If ms.X <> 0 Then
				initialrotation.X += ms.X
			End If

			If ms.Y <> 0 Then
				initialrotation.Y += ms.Y
			End If

			'Cap our movement on the y axis
			If initialrotation.Y < -89 Then
				initialrotation.Y = -89
			End If
			If initialrotation.Y > 89 Then
				initialrotation.Y = 89
			End If

			' Only the left button (index 0) combined with some movement rotates the camera.
			If ms.GetMouseButtons()(0) <> 0 And (ms.X <> 0 Or ms.Y <> 0) Then
				DXTools.Cameras.RotateCamera( _
					Direct3D.Geometry.DegreeToRadian(initialrotation.X), _
					Direct3D.Geometry.DegreeToRadian(initialrotation.Y), _
					0, True, 1)
			ElseIf mobjMouse.CurrentMouseState.GetMouseButtons()(1) <> 0 Then
				'N/A
			End If

			DXTools.Graphics.BeginScene(True, False, "{88CCE316-DCB1-4bc7-81C8-54649F8755A4}")

			'Skybox
			DXTools.GraphicsHelpers.SetWorldMatrix(Matrix.Multiply( _
				Matrix.Identity(), Matrix.Translation(0, -500, 0)))
			DXTools.DrawingHelpers.DrawMesh("Sky", True, True)

			Dim mymatrix As Matrix

			'Plane
			mymatrix = Matrix.Identity()
			mymatrix.Multiply(Matrix.Translation(0, -400, 0))
			DXTools.GraphicsHelpers.SetWorldMatrix(mymatrix)
			DXTools.DrawingHelpers.DrawMesh("Plane", True, True)

			'Cube
			mymatrix = Matrix.Identity()
			mymatrix.Multiply(Matrix.Translation(-100, 0, 0))
			DXTools.GraphicsHelpers.SetWorldMatrix(mymatrix)
			DXTools.DrawingHelpers.DrawMesh("Cube", True, True)

			'Billboard
			mymatrix = Matrix.Identity()
			' Each Multiply replaces mymatrix with itself times the argument. With DirectX row
			' vectors, the plane is first scaled to a tenth, then given a fixed 90-degree yaw and
			' -90-degree pitch, then yawed toward the camera, and only then moved to x = 100.
			' Translating earlier would swing it around the world origin.
			mymatrix.Multiply(Matrix.Scaling(0.1F, 0.1F, 0.1F))
			mymatrix.Multiply(Matrix.RotationYawPitchRoll(Direct3D.Geometry.DegreeToRadian(90), Direct3D.Geometry.DegreeToRadian(-90), 0))
			' Despite the names, mycameralookat holds the camera position and rotation holds the
			' look-at point. The negated yaw is computed from their X and Z coordinates, so the
			' plane turns only about the vertical axis.
			mycameralookat = DXTools.Cameras.ReturnCameraPosition()
			rotation = DXTools.Cameras.ReturnCameraLookAt()
			mymatrix.Multiply(Matrix.RotationYawPitchRoll(-DXTools.MathHelpers2.GetRotationInRadians(mycameralookat.X, _
				mycameralookat.Z, rotation.X, rotation.Z), 0, 0))
			mymatrix.Multiply(Matrix.Translation(100, 0, 0))
			DXTools.GraphicsHelpers.SetWorldMatrix(mymatrix)
			DXTools.DrawingHelpers.DrawMesh("Plane", True, True)

			DXTools.DrawingHelpers.DrawText(text, 0, 0)

			DXTools.Graphics.EndScene(True, Direct3D.Filter.None, -1)
			Application.DoEvents()
		Loop

		DoCleanUp()
	End Sub

	Protected Overrides Sub DoCleanUp()
		mobjMouse.Dispose()
		mobjMouse = Nothing
		RemoveHandler mobjForm.KeyDown, AddressOf Form_KeyDown
		MyBase.DoCleanUp()
	End Sub

	Protected Overrides Sub DoInit(Optional ByVal Windowed As Boolean = True, Optional ByVal Software As Boolean = False, Optional ByVal Depth As Direct3D.DepthFormat = Direct3D.DepthFormat.D16)
		' Only Windowed is passed on; software mode is always False and the depth format always
		' D16.
		MyBase.DoInit(Windowed, False, Direct3D.DepthFormat.D16)
		mobjForm.Text = GetName() & " Example"

		AddHandler mobjForm.KeyDown, AddressOf Form_KeyDown

		mobjMouse = New Microsoft.DirectX.DirectInput.Device(Microsoft.DirectX.DirectInput.SystemGuid.Mouse)
		' Non-exclusive background access lets the mouse be read even when the form lacks focus.
		' Acquire must come before Run reads CurrentMouseState.
		mobjMouse.SetCooperativeLevel(mobjForm, Microsoft.DirectX.DirectInput.CooperativeLevelFlags.NonExclusive Or Microsoft.DirectX.DirectInput.CooperativeLevelFlags.Background)
		mobjMouse.Acquire()

		DXTools.Textures.AddTexture("Dirt", LoadResourceImage("Dirt.png", "DX9Tools_Tester."))

		'Camera setting
		'No Movement
		DXTools.Cameras.AddCamera("Cam1", 0, 0, 250, 0, 0, 249, 0, 1, 0, _
			1.5707964F, 1, 10000, True)

		DXTools.Lights.EnableLighting(False)

		DXTools.GeoHelpers.LoadMesh("Sky", LoadResource("SkyBox.X", "DX9Tools_Tester."), Direct3D.MeshFlags.Managed)
		Dim tmpMesh As DXTools.Mesh = DXTools.Meshes.ReturnMesh("Sky")
		' The mesh refers to the "White" material and "Back" texture by name; both are registered
		' below, before Run draws anything.
		tmpMesh.Materials.Add("White")
		tmpMesh.Textures.Add("Back")
		DXTools.Materials.AddMaterial("White", System.Drawing.Color.White, System.Drawing.Color.White, True)
		'Background
		DXTools.Textures.AddTexture("Back", LoadResourceImage("Bluespotlite.png", "DX9Tools_Tester."))

		' Attached only around the gear load, so that mesh's texture files are routed through
		' LoadMeshHandler.
		AddHandler DXTools.General.GetEvents().LoadMesh, AddressOf LoadMeshHandler

		DXTools.GeoHelpers.LoadMesh("Cube", LoadResource("Gear.X", "DX9Tools_Tester."), Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Texture1, Direct3D.MeshFlags.Managed)

		RemoveHandler DXTools.General.GetEvents().LoadMesh, AddressOf LoadMeshHandler

		DXTools.GeoHelpers.LoadMesh("Plane", LoadResource("Plane.X", "DX9Tools_Tester."), Direct3D.MeshFlags.Managed)
		tmpMesh = DXTools.Meshes.ReturnMesh("Plane")
		tmpMesh.Materials.Add("White")
		tmpMesh.Textures.Add("Dirt")
	End Sub

	Private Sub LoadMeshHandler( _
		ByVal MeshName As String, _
		ByVal TextureFilename As String, _
		ByRef Texture As Microsoft.DirectX.Direct3D.BaseTexture, _
		ByRef TextureName As String _
	)
		' Keeps only the file name from the path the mesh names and loads that file from embedded
		' resources. It registers the texture under that name and returns the name through the
		' ByRef TextureName.
		TextureName = IO.Path.GetFileName(TextureFilename)
		Dim tmpTexture As Microsoft.DirectX.Direct3D.Texture = LoadResourceImage(TextureName, "DX9Tools_Tester.")

		DXTools.Textures.AddTexture(TextureName, tmpTexture)
	End Sub

	Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
		Select Case e.KeyCode
			Case Keys.Escape
				mobjForm.Close()
			Case Keys.W
				' Forward, backward and horizontal steps are 8 units while vertical pans are 4; A
				' and D, and Z and X, differ only in sign.
				DXTools.Cameras.MoveCameraForward(8)
			Case Keys.S
				DXTools.Cameras.MoveCameraBackward(8)
			Case Keys.A
				DXTools.Cameras.PanCameraHorizontally(8)
			Case Keys.D
				DXTools.Cameras.PanCameraHorizontally(-8)
			Case Keys.Z
				DXTools.Cameras.PanCameraVertically(4)
			Case Keys.X
				DXTools.Cameras.PanCameraVertically(-4)
		End Select
	End Sub

	Public Function GetDescription() As String Implements DXTTesterExt.IExample.GetDescription
		Return "Demonstrates how to do billboarding."
	End Function

	Public Function GetImage() As System.Drawing.Image Implements DXTTesterExt.IExample.GetImage
		' Loads Billboard.png from embedded resources, named relative to this type's namespace.
		Return New System.Drawing.Bitmap(Me.GetType(), "Billboard.png")
	End Function

	Public Function GetName() As String Implements DXTTesterExt.IExample.GetName
		Return "Billboard"
	End Function
End Class
